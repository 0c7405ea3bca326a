// Stand-in for the AutoCAD / Civil 3D API (2D lines of Autodesk.AutoCAD.Geometry): written from what the project calls.
using System;

namespace Autodesk.AutoCAD.Geometry
{
    /// <summary>An unbounded line through a point, along a direction.</summary>
    public partial class Line2d
    {
        private readonly Point2d _point;

        public Line2d(Point2d point, Vector2d direction) { _point = point; Direction = direction; }
        public Line2d(Point2d point1, Point2d point2) : this(point1, point2 - point1) { }

        public Vector2d Direction { get; }

        /// <summary>The point where the two lines cross; null when they are parallel.</summary>
        public Point2d[] IntersectWith(Line2d line)
        {
            double cross = Direction.X * line.Direction.Y - Direction.Y * line.Direction.X;
            if (Math.Abs(cross) <= 1e-12 * Direction.Length * line.Direction.Length) return null;
            var w = line._point - _point;
            return new[] { _point + Direction * ((w.X * line.Direction.Y - w.Y * line.Direction.X) / cross) };
        }
    }
}
