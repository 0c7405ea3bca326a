// Stand-in for the AutoCAD / Civil 3D API (MPolygon of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A polygon of loops taken from closed polylines (their vertices joined by straight sides).</summary>
    public partial class MPolygon : Entity
    {
        private readonly List<List<Point2d>> _loops = new List<List<Point2d>>();

        public void AppendLoopFromBoundary(Polyline plBoundary, bool excludeCrossing, double tolerance) =>
            _loops.Add(Enumerable.Range(0, plBoundary.NumberOfVertices).Select(i => plBoundary.GetPoint3dAt(i).Convert2d()).ToList());

        /// <summary>The indexes of the loops that hold the point (a point on a side counts as inside).</summary>
        public IntegerCollection IsPointInsideMPolygon(Point3d worldPoint, double tolerance)
        {
            var found = new IntegerCollection();
            for (int i = 0; i < _loops.Count; i++)
                if (Inside(_loops[i], worldPoint.Convert2d(), tolerance)) found.Add(i);
            return found;
        }

        private static bool Inside(List<Point2d> loop, Point2d p, double tolerance)
        {
            bool inside = false;
            for (int i = 0, j = loop.Count - 1; i < loop.Count; j = i++)
            {
                Point2d a = loop[i], b = loop[j];
                var ab = b - a;
                double t = ab.Length == 0 ? 0 : System.Math.Max(0, System.Math.Min(1, (p - a).DotProduct(ab) / (ab.Length * ab.Length)));
                if ((a + ab * t).DistanceTo(p) <= tolerance) return true;
                if ((a.Y > p.Y) != (b.Y > p.Y) && p.X < a.X + (p.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y)) inside = !inside;
            }
            return inside;
        }
    }
}
