// Stand-in for the AutoCAD / Civil 3D API (station text of Autodesk.Civil.DatabaseServices.Alignment): written from what the project calls.
using System;
using System.Globalization;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        /// <summary>The station as text, thousands before the "+": 1234.5 gives "1+234.50". The stand-in's alignments have
        /// no station equations, so the raw station is written.</summary>
        public string GetStationStringWithEquations(double rawStation)
        {
            double s = Math.Round(Math.Abs(rawStation), 2), km = Math.Floor(s / 1000);
            return (rawStation < 0 ? "-" : "") + km.ToString(CultureInfo.InvariantCulture) + "+" + (s - km * 1000).ToString("000.00", CultureInfo.InvariantCulture);
        }
    }
}
