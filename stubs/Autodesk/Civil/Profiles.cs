// Stand-in for the AutoCAD / Civil 3D API (profiles of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A profile is given by its PVIs [station, elevation] with an optional vertical curve at each inner PVI: a symmetric
// parabola ("CurveLength"), an asymmetric one ("CurveLength" before the PVI, "CurveLength2" after) or a circular arc
// ("CurveType": "Circular", radius = CurveLength / |grade change|). Tangents join the curves. Grades are rise over run.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Keeps a profile's PVIs and, on first use, lays them out into a cached list of tangents and
    /// vertical curves, which the Entities collection, ElevationAt and GradeAt all read. A curve
    /// sits at each inner PVI with a curve length, and a tangent fills any gap of positive length
    /// before it. The entities are numbered 1, 2, ..., with 0 standing for no entity before the
    /// first or after the last. At picks the last entity starting at or before the station, and
    /// throws ArgumentException outside the PVIs' station range. Each curve type works out its
    /// elevation and grade from its grades in and out (G1, G2) and its PVI.
    /// </summary>
    public enum ProfileEntityType { Tangent = 0, Circular = 1, ParabolaSymmetric = 2, ParabolaAsymmetric = 3 }

    public enum VerticalCurveType { Parabola, Circular, AsymmetricParabola }

    /// <summary>A point of intersection of the profile's tangents, with the vertical curve there.</summary>
    public partial class ProfilePVI
    {
        [JsonProperty(Order = -2)]
        public double Station { get; set; }
        [JsonProperty(Order = -1)]
        public double Elevation { get; set; }
        [JsonProperty]
        public double CurveLength { get; set; }
        [JsonProperty]
        internal double CurveLength2 { get; set; }
        [JsonProperty]
        internal VerticalCurveType CurveType { get; set; }
    }

    public abstract partial class ProfileEntity
    {
        public uint EntityId { get; internal set; }
        public abstract ProfileEntityType EntityType { get; }
        public uint EntityBefore { get; internal set; }
        public uint EntityAfter { get; internal set; }
        public double StartStation { get; internal set; }
        public double EndStation { get; internal set; }
        public double Length => EndStation - StartStation;
        public double StartElevation => ElevationAt(StartStation);
        public double EndElevation => ElevationAt(EndStation);
        public double GradeIn => GradeAt(StartStation);
        public double GradeOut => GradeAt(EndStation);
        internal abstract double ElevationAt(double station);
        internal abstract double GradeAt(double station);
    }

    public partial class ProfileTangent : ProfileEntity
    {
        internal double Elevation0;
        public override ProfileEntityType EntityType => ProfileEntityType.Tangent;
        public double Grade { get; internal set; }
        internal override double ElevationAt(double station) => Elevation0 + Grade * (station - StartStation);
        internal override double GradeAt(double station) => Grade;
    }

    /// <summary>A vertical curve between the grades in and out, about its PVI.</summary>
    public abstract partial class ProfileCurve : ProfileEntity
    {
        internal double G1, G2;
        public double PVIStation { get; internal set; }
        public double PVIElevation { get; internal set; }
        /// <summary>Length per percent of grade change.</summary>
        public double K => Length / Math.Abs(100 * (G2 - G1));
    }

    public partial class ProfileParabolaSymmetric : ProfileCurve
    {
        public override ProfileEntityType EntityType => ProfileEntityType.ParabolaSymmetric;
        public double Radius => Length / Math.Abs(G2 - G1);
        internal override double ElevationAt(double station)
        {
            double x = station - StartStation;
            return PVIElevation - G1 * (PVIStation - StartStation) + G1 * x + (G2 - G1) / (2 * Length) * x * x;
        }
        internal override double GradeAt(double station) => G1 + (G2 - G1) * (station - StartStation) / Length;
    }

    /// <summary>Two parabolas that meet at the PVI's station with a common grade.</summary>
    public partial class ProfileParabolaAsymmetric : ProfileCurve
    {
        public double AsymmetricLength1 => PVIStation - StartStation;
        public double AsymmetricLength2 => EndStation - PVIStation;
        private double GM => (G1 * AsymmetricLength1 + G2 * AsymmetricLength2) / Length;
        public override ProfileEntityType EntityType => ProfileEntityType.ParabolaAsymmetric;
        internal override double ElevationAt(double station)
        {
            if (station <= PVIStation)
            {
                double x = station - StartStation;
                return PVIElevation - G1 * AsymmetricLength1 + G1 * x + (GM - G1) / (2 * AsymmetricLength1) * x * x;
            }
            double y = EndStation - station;
            return PVIElevation + G2 * AsymmetricLength2 - G2 * y + (G2 - GM) / (2 * AsymmetricLength2) * y * y;
        }
        internal override double GradeAt(double station) => station <= PVIStation
            ? G1 + (GM - G1) * (station - StartStation) / AsymmetricLength1
            : G2 - (G2 - GM) * (EndStation - station) / AsymmetricLength2;
    }

    /// <summary>A circular arc tangent to both grades.</summary>
    public partial class ProfileCircular : ProfileCurve
    {
        public override ProfileEntityType EntityType => ProfileEntityType.Circular;
        public double Radius { get; internal set; }
        /// <summary>+1 for a sag (centre above), -1 for a crest.</summary>
        private double Side => G2 > G1 ? 1 : -1;
        private double CenterStation => StartStation - Side * Radius * Math.Sin(Math.Atan(G1));
        private double CenterElevation => PVIElevation - G1 * (PVIStation - StartStation) + Side * Radius * Math.Cos(Math.Atan(G1));
        internal override double ElevationAt(double station)
        {
            double dx = station - CenterStation;
            return CenterElevation - Side * Math.Sqrt(Radius * Radius - dx * dx);
        }
        internal override double GradeAt(double station)
        {
            double dx = station - CenterStation;
            return Side * dx / Math.Sqrt(Radius * Radius - dx * dx);
        }
    }

    public partial class ProfileEntityCollection : IEnumerable<ProfileEntity>
    {
        private readonly Profile _owner;
        internal ProfileEntityCollection(Profile owner) { _owner = owner; }
        private List<ProfileEntity> Items => _owner.Laid();
        public int Count => Items.Count;
        public uint FirstEntity => Items.Count == 0 ? 0 : Items[0].EntityId;
        public uint LastEntity => Items.Count == 0 ? 0 : Items[Items.Count - 1].EntityId;
        public ProfileEntity this[int index] => Items[index];
        public ProfileEntity EntityAtId(uint entityId) =>
            Items.FirstOrDefault(e => e.EntityId == entityId) ?? throw new ArgumentException("No entity with id " + entityId);
        public ProfileEntity EntityAtStation(double station) => _owner.At(station);
        public IEnumerator<ProfileEntity> GetEntityEnumerator() => Items.GetEnumerator();
        public IEnumerator<ProfileEntity> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>A profile along an alignment, built from its PVIs.</summary>
    public partial class Profile : Entity
    {
        private List<ProfilePVI> _pvis = new List<ProfilePVI>();
        private List<ProfileEntity> _entities;

        public Profile() { Entities = new ProfileEntityCollection(this); }

        [JsonProperty]
        public ObjectId AlignmentId { get; set; }
        [JsonProperty("PVIs")]
        internal List<ProfilePVI> PVIs { get => _pvis; set { _pvis = value; _entities = null; } }

        public ProfileEntityCollection Entities { get; }
        public double StartingStation => _pvis.Count == 0 ? 0 : _pvis.Min(p => p.Station);
        public double EndingStation => _pvis.Count == 0 ? 0 : _pvis.Max(p => p.Station);

        public double ElevationAt(double station) => At(station).ElevationAt(station);
        public double GradeAt(double station) => At(station).GradeAt(station);

        internal ProfileEntity At(double station)
        {
            var items = Laid();
            if (items.Count == 0 || station < StartingStation - 1e-6 || station > EndingStation + 1e-6)
                throw new ArgumentException("Station out of the profile's range");
            return items.LastOrDefault(e => e.StartStation <= station + 1e-9) ?? items[0];
        }

        /// <summary>Builds the tangents and curves from the PVIs, numbering them 1, 2, ...</summary>
        internal List<ProfileEntity> Laid()
        {
            if (_entities != null) return _entities;
            var pvi = _pvis.OrderBy(p => p.Station).ToList();
            var list = new List<ProfileEntity>();
            double grade(int i) => (pvi[i + 1].Elevation - pvi[i].Elevation) / (pvi[i + 1].Station - pvi[i].Station);
            double lastStation = pvi.Count > 0 ? pvi[0].Station : 0;
            for (int i = 1; i < pvi.Count; i++)
            {
                ProfileCurve curve = null;
                if (i < pvi.Count - 1 && pvi[i].CurveLength > 0)
                {
                    double g1 = grade(i - 1), g2 = grade(i), s = pvi[i].Station;
                    switch (pvi[i].CurveType)
                    {
                        case VerticalCurveType.Circular:
                            double r = pvi[i].CurveLength / Math.Abs(g2 - g1), a1 = Math.Atan(g1), a2 = Math.Atan(g2);
                            double tan = r * Math.Tan(Math.Abs(a2 - a1) / 2);
                            curve = new ProfileCircular { Radius = r, StartStation = s - tan * Math.Cos(a1), EndStation = s + tan * Math.Cos(a2) };
                            break;
                        case VerticalCurveType.AsymmetricParabola:
                            curve = new ProfileParabolaAsymmetric { StartStation = s - pvi[i].CurveLength, EndStation = s + pvi[i].CurveLength2 };
                            break;
                        default:
                            curve = new ProfileParabolaSymmetric { StartStation = s - pvi[i].CurveLength / 2, EndStation = s + pvi[i].CurveLength / 2 };
                            break;
                    }
                    curve.G1 = g1; curve.G2 = g2; curve.PVIStation = s; curve.PVIElevation = pvi[i].Elevation;
                }
                double tangentEnd = curve?.StartStation ?? pvi[i].Station;
                if (tangentEnd > lastStation + 1e-9)
                    list.Add(new ProfileTangent { StartStation = lastStation, EndStation = tangentEnd, Grade = grade(i - 1),
                        Elevation0 = pvi[i - 1].Elevation + grade(i - 1) * (lastStation - pvi[i - 1].Station) });
                if (curve != null) list.Add(curve);
                lastStation = curve?.EndStation ?? pvi[i].Station;
            }
            for (int i = 0; i < list.Count; i++)
            {
                list[i].EntityId = (uint)(i + 1);
                list[i].EntityBefore = (uint)i;
                list[i].EntityAfter = i + 1 < list.Count ? (uint)(i + 2) : 0;
            }
            return _entities = list;
        }
    }
}
