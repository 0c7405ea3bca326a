using Autodesk.AutoCAD.Geometry;

namespace AutoCAD.Extensions.Geometry
{
    public static class PointExtensions
    {
        /// <summary>The point in the XY plane, without its Z.</summary>
        public static Point2d To2d(this Point3d point) => new Point2d(point.X, point.Y);

        /// <summary>The point at Z = 0.</summary>
        public static Point3d To3d(this Point2d point) => new Point3d(point.X, point.Y, 0);
    }
}
