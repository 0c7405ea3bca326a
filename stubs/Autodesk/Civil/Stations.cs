// Stand-in for the AutoCAD / Civil 3D API (stations of Autodesk.Civil.DatabaseServices): written from what the project calls.
// Callers merge station sets with Union: two stations at the same station value are the same station.
using System;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Station
    {
        public override bool Equals(object obj) => obj is Station s && Math.Round(s.RawStation, 6) == Math.Round(RawStation, 6);
        public override int GetHashCode() => Math.Round(RawStation, 6).GetHashCode();
    }
}
