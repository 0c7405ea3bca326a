using Autodesk.AutoCAD.Geometry;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    /// <summary>
    /// Horizontal alignment Point Of Intersection
    /// </summary>
    public struct PI
    {
        /// <summary>
        /// Point of the horizontal alignment PI
        /// </summary>
        public Point2d PIPoint;

        /// <summary>
        /// Station of the horizontal alignment PI
        /// </summary>
        public double PIStation;

        /// <summary>
        /// Constructor for <typeparamref name="PI"/>
        /// </summary>
        /// <param name="piPoint">Point of the horizontal alignment PI</param>
        /// <param name="piStation">Station of the horizontal alignment PI</param>
        public PI(Point2d piPoint, double piStation)
        {
            PIPoint = piPoint;
            PIStation = piStation;
        }
    }
}
