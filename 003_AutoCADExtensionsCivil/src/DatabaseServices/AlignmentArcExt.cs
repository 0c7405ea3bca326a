/*
 * Turns an alignment arc's directions into tangent lines and center-based polar angles, and maps
 * points to stations over the swept angle; GetEndAngle and GetStationFor build on GetStartAngle,
 * and PIPoints combines the rest.
 */
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class AlignmentArcExt
    {
        public static Line2d GetStartTangent(this AlignmentArc arc)
        {
            return new Line2d(arc.StartPoint, new Vector2d(Math.Sin(arc.StartDirection), Math.Cos(arc.StartDirection)));
        }

        /// <summary>
        /// Polar angle of the start radius: the tangent (sin d, cos d) has polar angle π/2 − d, and
        /// turning it −90° or +90° gives −d or π − d.
        /// </summary>
        public static double GetStartAngle(this AlignmentArc arc)
        {
            return arc.Clockwise ? Math.PI - arc.StartDirection : -arc.StartDirection;
        }

        public static Line2d GetEndTangent(this AlignmentArc arc)
        {
            return new Line2d(arc.EndPoint, new Vector2d(Math.Sin(arc.EndDirection), Math.Cos(arc.EndDirection)));
        }

        /// <summary>
        /// Shifted one turn so the end lies below the start on clockwise arcs and above it
        /// otherwise; e.g. counterclockwise, directions 0.2 and 6.0 give −0.2 and −6.0 + 2π ≈
        /// 0.283.
        /// </summary>
        public static double GetEndAngle(this AlignmentArc arc)
        {
            if (arc.Clockwise)
            {
                var r = Math.PI - arc.EndDirection;

                if (r > arc.GetStartAngle())
                    r -= Math.PI * 2.0;

                return r;
            }

            var d = -arc.EndDirection;

            if (d < arc.GetStartAngle())
                d += Math.PI * 2.0;

            return d;
        }

        /// <summary>
        /// The center-to-point angle is moved by whole turns toward the start–end range, then
        /// interpolated; e.g. range −0.2…0.283, stations 100…150, angle 6.2 → −0.083 → about 112.1,
        /// not clamped to the arc's stations.
        /// </summary>
        public static double GetStationFor(this AlignmentArc arc, Point2d point)
        {
            var angle = new Line2d(arc.CenterPoint, point).Direction.Angle;

            double newAngle;

            if (angle < Math.Min(arc.GetStartAngle(), arc.GetEndAngle()))
                newAngle = angle + Math.PI * 2.0;
            else if (angle > Math.Max(arc.GetStartAngle(), arc.GetEndAngle()))
                newAngle = angle - Math.PI * 2.0 * Math.Ceiling((angle - Math.Max(arc.GetStartAngle(), arc.GetEndAngle())) / (Math.PI * 2.0));
            else
                newAngle = angle;

            return (arc.EndStation - arc.StartStation) * (newAngle - arc.GetStartAngle()) /
                   (arc.GetEndAngle() - arc.GetStartAngle()) + arc.StartStation;
        }

        /// <summary>
        /// Falls back to the central angle Length / Radius when the property throws; radius 10 and
        /// length 40 give 4 rad &gt; π.
        /// </summary>
        public static bool IsGreaterThan180(this AlignmentArc arc)
        {
            try
            {
                return arc.GreaterThan180;
            }
            catch (InvalidOperationException)
            {
                return arc.Length / arc.Radius > Math.PI;
            }
        }


        /// <summary>
        /// Past 180°, the tangent at PassThroughPoint1 is intersected with both end tangents,
        /// giving two PIs stationed by GetStationFor; otherwise there is one PI at PIStation, or
        /// none if the tangents don't meet.
        /// </summary>
        public static PI[] PIPoints(this AlignmentArc arc)
        {
            if (arc.IsGreaterThan180())
            {
                var passThroughTangent = new Line2d(arc.PassThroughPoint1,
                                   (arc.PassThroughPoint1 - arc.CenterPoint).GetPerpendicularVector());
                var pi1 = arc.GetStartTangent().IntersectWith(passThroughTangent)[0];
                var pi2 = arc.GetEndTangent().IntersectWith(passThroughTangent)[0];

                return new[]
                       {
                           new PI(pi1, arc.GetStationFor(pi1)), new PI(pi2, arc.GetStationFor(pi2))
                       };
            }

            var points = arc.GetStartTangent().IntersectWith(arc.GetEndTangent());

            return points?.Length > 0
                       ? new[] {new PI(points[0], arc.PIStation)}
                       : Array.Empty<PI>();
        }
    }
}
