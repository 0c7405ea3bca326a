// Stand-in for the AutoCAD / Civil 3D API (points and polylines of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class DBPoint : Entity
    {
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }

        [JsonProperty]
        public Point3d Position { get; set; }

        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { Position };
    }

    /// <summary>A lightweight polyline: its vertices in the XY plane with the bulge of the segment that starts at each, open or closed.</summary>
    public partial class Polyline : Curve
    {
        [JsonProperty]
        internal List<Point2d> Vertices { get; private set; } = new List<Point2d>();
        [JsonProperty]
        internal List<double> Bulges { get; private set; } = new List<double>();
        [JsonProperty]
        public override bool Closed { get; set; }

        public int NumberOfVertices => Vertices.Count;

        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            Vertices.Insert(index, pt);
            Bulges.Insert(index, bulge);
        }

        public void RemoveVertexAt(int index)
        {
            Vertices.RemoveAt(index);
            Bulges.RemoveAt(index);
        }

        public Point3d GetPoint3dAt(int index) => new Point3d(Vertices[index].X, Vertices[index].Y, 0);
    }
}
