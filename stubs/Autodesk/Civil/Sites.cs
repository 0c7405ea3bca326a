// Stand-in for the AutoCAD / Civil 3D API (sites and feature lines of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "Site" is an object of the drawing; a "FeatureLine" names its site in "SiteId" and lists its "Points" ([x, y, z]) in
// order. "ElevationPoints" gives the indexes of the points that are elevation points (the others are PI points), and
// "RelativeElevations", one a point, their elevations relative to the ground (0 when left out). The line's parameter
// runs from 0 at its first point to 1, 2, ... at the next ones.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.Civil
{
    public enum FeatureLinePointType { PIPoint, ElevationPoint }
}

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public ObjectIdCollection GetSiteIds() => IdsOf<DatabaseServices.Site>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Site : DBObject
    {
        [JsonProperty(Order = -6)]
        public string Name { get; set; } = "";
        [JsonProperty]
        public string Description { get; set; } = "";
        public string DisplayName => Name;

        public ObjectIdCollection GetFeatureLineIds()
        {
            var id = ObjectId;
            return Database.IdsOf<FeatureLine>(f => f.SiteId == id);
        }
    }

    /// <summary>A 3D line through its points, straight between them.</summary>
    public partial class FeatureLine : Entity
    {
        [JsonProperty]
        public ObjectId SiteId { get; set; }
        [JsonProperty("Points")]
        internal List<Point3d> Vertices { get; private set; } = new List<Point3d>();
        [JsonProperty]
        internal List<int> ElevationPoints { get; private set; } = new List<int>();
        [JsonProperty]
        internal List<double> RelativeElevations { get; private set; } = new List<double>();

        public int PointsCount => Vertices.Count;
        public int ElevationPointsCount => ElevationPoints.Count;
        public double Length2D => Segments.Sum(s => Flat(s.a, s.b));
        public double Length3D => Segments.Sum(s => s.a.DistanceTo(s.b));
        public double MaxElevation => Vertices.Max(p => p.Z);
        public double MinElevation => Vertices.Min(p => p.Z);
        public double MaxGrade => Segments.Max(s => Grade(s.a, s.b));
        public double MinGrade => Segments.Min(s => Grade(s.a, s.b));

        private IEnumerable<(Point3d a, Point3d b)> Segments => Vertices.Zip(Vertices.Skip(1), (a, b) => (a, b));
        private static double Flat(Point3d a, Point3d b) => Math.Sqrt((b.X - a.X) * (b.X - a.X) + (b.Y - a.Y) * (b.Y - a.Y));
        private static double Grade(Point3d a, Point3d b) => Flat(a, b) == 0 ? 0 : (b.Z - a.Z) / Flat(a, b);

        public Point3dCollection GetPoints(FeatureLinePointType type) => new Point3dCollection(Vertices.Where((p, i) =>
            ElevationPoints.Contains(i) == (type == FeatureLinePointType.ElevationPoint)).ToArray());

        public override double EndParam => Math.Max(0, Vertices.Count - 1);

        private int Check(double value)
        {
            if (Vertices.Count == 0 || value < -1e-9 || value > EndParam + 1e-9)
                throw new AcException(AutoCAD.Runtime.ErrorStatus.InvalidInput, "Parameter out of the feature line's range");
            return Math.Min((int)Math.Floor(Math.Max(0, value)), Math.Max(0, Vertices.Count - 2));
        }

        public override Point3d GetPointAtParameter(double value)
        {
            int i = Check(value);
            if (Vertices.Count == 1) return Vertices[0];
            return Vertices[i] + (Vertices[i + 1] - Vertices[i]) * (value - i);
        }

        /// <summary>The distance along the line (in 3D) from its start.</summary>
        public override double GetDistanceAtParameter(double value)
        {
            int i = Check(value);
            return Segments.Take(i).Sum(s => s.a.DistanceTo(s.b)) + GetPointAtParameter(i).DistanceTo(GetPointAtParameter(value));
        }

        /// <summary>The parameter of the line's nearest point.</summary>
        public override double GetParameterAtPoint(Point3d point)
        {
            double best = 0, bestD = double.MaxValue;
            for (int i = 0; i + 1 < Vertices.Count; i++)
            {
                var ab = Vertices[i + 1] - Vertices[i];
                double t = ab.Length == 0 ? 0 : Math.Max(0, Math.Min(1, (point - Vertices[i]).DotProduct(ab) / ab.DotProduct(ab)));
                double d = (Vertices[i] + ab * t).DistanceTo(point);
                if (d < bestD - 1e-12) { bestD = d; best = i + t; }
            }
            return best;
        }

        /// <summary>The grade of the stretch that reaches the point (0 at the start).</summary>
        public double GetGradeInAtPoint(Point3d point)
        {
            double p = GetParameterAtPoint(point);
            int i = (int)Math.Ceiling(p - 1e-9) - 1;
            return i < 0 ? 0 : Grade(Vertices[i], Vertices[i + 1]);
        }

        /// <summary>The grade of the stretch that leaves the point (0 at the end).</summary>
        public double GetGradeOutAtPoint(Point3d point)
        {
            int i = (int)Math.Floor(GetParameterAtPoint(point) + 1e-9);
            return i >= Vertices.Count - 1 ? 0 : Grade(Vertices[i], Vertices[i + 1]);
        }

        /// <summary>The elevation relative to the ground, straight between the points' given values.</summary>
        public double GetPointRelativeElevation(Point3d point)
        {
            double Rel(int k) => k < RelativeElevations.Count ? RelativeElevations[k] : 0;
            double p = GetParameterAtPoint(point);
            int i = Math.Min((int)Math.Floor(p), Math.Max(0, Vertices.Count - 2));
            return Vertices.Count < 2 ? Rel(0) : Rel(i) + (Rel(i + 1) - Rel(i)) * (p - i);
        }

        protected override IEnumerable<Point3d> ExtentsPoints() => Vertices;
    }
}
