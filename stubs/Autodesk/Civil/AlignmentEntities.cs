// Stand-in for the AutoCAD / Civil 3D API (alignment entities of Autodesk.Civil.DatabaseServices): written from what the project calls.
// Geometry: every sub-entity is a line, an arc or a clothoid spiral, laid out end to end from the alignment's start
// point and direction; its curvature goes linearly from its start value to its end value (positive turns left).
// Directions are radians counter-clockwise from the X axis; StartDirection and EndDirection give them as the callers read
// them: azimuths, radians clockwise from north (the Y axis).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    public enum SpiralType { Clothoid = 256, SineHalfWave = 257, JapaneseCubic = 258, Bloss = 259, CubicParabola = 260, Sinusoidal = 261, BiQuadratic = 262 }
    /// <summary>The same values as SpiralType, under the name some callers use.</summary>
    public enum SpiralDefinitionType { Clothoid = 256, SineHalfWave = 257, JapaneseCubic = 258, Bloss = 259, CubicParabola = 260, Sinusoidal = 261, BiQuadratic = 262 }
    public enum SpiralDirectionType { DirectionLeft = 1, DirectionRight = 2 }
    public enum SpiralCurveType { InCurve = 0, OutCurve = 1 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum AlignmentEntityType
    {
        Line = 257, Arc = 258, Spiral = 259, SpiralCurveSpiral = 260, SpiralLineSpiral = 261, SpiralLine = 262, LineSpiral = 263,
        SpiralCurve = 264, CurveSpiral = 265, SpiralSpiralCurveSpiralSpiral = 266, MultipleSegments = 267,
        SpiralCurveSpiralCurveSpiral = 268, SpiralCurveSpiralSpiralCurveSpiral = 269, SpiralSpiral = 270, SpiralSpiralCurve = 271,
        CurveSpiralSpiral = 272, CurveLineCurve = 273, CurveReverseCurve = 274, CurveCurveReverseCurve = 275, SpiralCurveSpiralSpiral = 276,
    }

    public enum AlignmentSubEntityType { Line = 0, Arc = 1, Spiral = 2 }

    /// <summary>A line, arc or spiral piece of an alignment entity.</summary>
    public abstract partial class AlignmentSubEntity
    {
        /// <summary>Curvature at the start and at the end (1/radius, positive to the left).</summary>
        internal abstract double StartCurvature { get; }
        internal abstract double EndCurvature { get; }
        internal double Start;
        internal double Direction0;
        internal Point2d Origin;

        [JsonProperty(Order = -1)]
        public double Length { get; set; }
        public abstract AlignmentSubEntityType SubEntityType { get; }
        public double StartStation => Start;
        public double EndStation => Start + Length;
        public Point2d StartPoint => Origin;
        public Point2d EndPoint => PointAt(Length);
        public double StartDirection => Normalize(Math.PI / 2 - Direction0);
        public double EndDirection => Normalize(Math.PI / 2 - DirectionAt(Length));

        internal double CurvatureAt(double s) => StartCurvature + (EndCurvature - StartCurvature) * (Length == 0 ? 0 : s / Length);
        internal double DirectionAt(double s) => Direction0 + StartCurvature * s + (EndCurvature - StartCurvature) * (Length == 0 ? 0 : s * s / (2 * Length));

        /// <summary>The point at a distance s from the start: exact for lines and arcs, by Simpson's rule for spirals.</summary>
        internal Point2d PointAt(double s)
        {
            double k0 = StartCurvature, k1 = EndCurvature;
            if (k0 == 0 && k1 == 0)
                return new Point2d(Origin.X + s * Math.Cos(Direction0), Origin.Y + s * Math.Sin(Direction0));
            if (k0 == k1)
            {
                double t = DirectionAt(s);
                return new Point2d(Origin.X + (Math.Sin(t) - Math.Sin(Direction0)) / k0, Origin.Y - (Math.Cos(t) - Math.Cos(Direction0)) / k0);
            }
            int n = 2 * Math.Max(16, (int)Math.Ceiling(s));
            double h = s / n, x = 0, y = 0;
            for (int i = 0; i <= n; i++)
            {
                double w = i == 0 || i == n ? 1 : i % 2 == 1 ? 4 : 2, t = DirectionAt(i * h);
                x += w * Math.Cos(t);
                y += w * Math.Sin(t);
            }
            return new Point2d(Origin.X + x * h / 3, Origin.Y + y * h / 3);
        }

        internal static double Normalize(double a)
        {
            a %= 2 * Math.PI;
            return a < 0 ? a + 2 * Math.PI : a;
        }
    }

    public partial class AlignmentSubEntityLine : AlignmentSubEntity
    {
        internal override double StartCurvature => 0;
        internal override double EndCurvature => 0;
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Line;
        public double Direction => StartDirection;
    }

    public partial class AlignmentSubEntityArc : AlignmentSubEntity
    {
        [JsonProperty]
        public double Radius { get; set; }
        [JsonProperty]
        public bool Clockwise { get; set; }
        internal override double StartCurvature => (Clockwise ? -1 : 1) / Radius;
        internal override double EndCurvature => StartCurvature;
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Arc;
        /// <summary>The angle the arc turns through, in radians.</summary>
        public double Delta => Length / Radius;
        public bool GreaterThan180 => Delta > Math.PI;
        public Point2d CenterPoint => new Point2d(Origin.X - Math.Sin(Direction0) / StartCurvature, Origin.Y + Math.Cos(Direction0) / StartCurvature);
        public Point2d PassThroughPoint1 => PointAt(Length / 2);
        /// <summary>The station of the arc's PI: its start plus the tangent length R·tan(Δ/2).</summary>
        public double PIStation => StartStation + Radius * Math.Tan(Delta / 2);
        public Point2d PIPoint => PointAt(0) + new Vector2d(Math.Cos(Direction0), Math.Sin(Direction0)) * (Radius * Math.Tan(Delta / 2));
    }

    public partial class AlignmentSubEntitySpiral : AlignmentSubEntity
    {
        /// <summary>Radius at the start and at the end; infinite where the spiral meets a tangent.</summary>
        [JsonProperty]
        public double RadiusIn { get; set; } = double.PositiveInfinity;
        [JsonProperty]
        public double RadiusOut { get; set; } = double.PositiveInfinity;
        [JsonProperty]
        public bool Clockwise { get; set; }
        internal override double StartCurvature => double.IsInfinity(RadiusIn) ? 0 : (Clockwise ? -1 : 1) / RadiusIn;
        internal override double EndCurvature => double.IsInfinity(RadiusOut) ? 0 : (Clockwise ? -1 : 1) / RadiusOut;
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Spiral;
        /// <summary>
        /// Always Clothoid in this stub, as PointAt lays every spiral out as a clothoid, unlike
        /// Civil 3D, which reports the definition each spiral was made with, any value of
        /// SpiralType.
        /// </summary>
        public SpiralType SpiralDefinition => SpiralType.Clothoid;
        public SpiralDirectionType Direction => Clockwise ? SpiralDirectionType.DirectionRight : SpiralDirectionType.DirectionLeft;
        public SpiralCurveType CurveType => Math.Abs(EndCurvature) >= Math.Abs(StartCurvature) ? SpiralCurveType.InCurve : SpiralCurveType.OutCurve;
        /// <summary>The clothoid's parameter: A² = L / |change of curvature|.</summary>
        public double A => Math.Sqrt(Length / Math.Abs(EndCurvature - StartCurvature));
        /// <summary>The angle the spiral turns through, in radians.</summary>
        public double Delta => Math.Abs(DirectionAt(Length) - Direction0);

        /// <summary>The far end seen from the end of least curvature, along and across that end's tangent.</summary>
        private (double x, double y) Local
        {
            get
            {
                bool fromStart = CurveType == SpiralCurveType.InCurve;
                Point2d o = fromStart ? StartPoint : EndPoint, p = fromStart ? EndPoint : StartPoint;
                double t = fromStart ? Direction0 : DirectionAt(Length), dx = p.X - o.X, dy = p.Y - o.Y;
                return (Math.Abs(dx * Math.Cos(t) + dy * Math.Sin(t)), Math.Abs(-dx * Math.Sin(t) + dy * Math.Cos(t)));
            }
        }
        public double TotalX => Local.x;
        public double TotalY => Local.y;
        public double LongTangent => TotalX - TotalY / Math.Tan(Delta);
        public double ShortTangent => TotalY / Math.Sin(Delta);
    }

    /// <summary>An element of an alignment: one line, arc or spiral, or a group of them laid out together.</summary>
    [JsonObject]
    public abstract partial class AlignmentEntity : IEnumerable<AlignmentSubEntity>
    {
        internal Alignment Owner;
        internal List<AlignmentSubEntity> Parts = new List<AlignmentSubEntity>();

        public int EntityId { get; internal set; }
        public abstract AlignmentEntityType EntityType { get; }
        public int EntityBefore { get; internal set; }
        public int EntityAfter { get; internal set; }
        public int SubEntityCount => Parts.Count;
        public AlignmentSubEntity this[int index] => Parts[index];
        public IEnumerator<AlignmentSubEntity> GetEnumerator() => Parts.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Parts.GetEnumerator();

        internal T Part<T>(int index) where T : AlignmentSubEntity => index < Parts.Count ? Parts[index] as T : null;
    }

    /// <summary>Base of the entity classes: where the entity starts and ends.</summary>
    public abstract partial class AlignmentCurve : AlignmentEntity
    {
        public double StartStation => Parts[0].StartStation;
        public double EndStation => Parts[Parts.Count - 1].EndStation;
        public double Length => Parts.Sum(p => p.Length);
        public Point2d StartPoint => Parts[0].StartPoint;
        public Point2d EndPoint => Parts[Parts.Count - 1].EndPoint;
    }

    /// <summary>One line, arc or spiral: the file gives its values on the entity itself.</summary>
    public abstract partial class AlignmentSingle<T> : AlignmentCurve where T : AlignmentSubEntity, new()
    {
        protected AlignmentSingle() { Parts.Add(new T()); }
        internal T Sub => (T)Parts[0];
        [JsonProperty(Order = -1)]
        public new double Length { get => Sub.Length; set => Sub.Length = value; }
        public double StartDirection => Sub.StartDirection;
        public double EndDirection => Sub.EndDirection;
    }

    public partial class AlignmentLine : AlignmentSingle<AlignmentSubEntityLine>
    {
        public override AlignmentEntityType EntityType => AlignmentEntityType.Line;
        public double Direction => Sub.Direction;
    }

    public partial class AlignmentArc : AlignmentSingle<AlignmentSubEntityArc>
    {
        public override AlignmentEntityType EntityType => AlignmentEntityType.Arc;
        [JsonProperty]
        public double Radius { get => Sub.Radius; set => Sub.Radius = value; }
        [JsonProperty]
        public bool Clockwise { get => Sub.Clockwise; set => Sub.Clockwise = value; }
        public double Delta => Sub.Delta;
        public bool GreaterThan180 => Sub.GreaterThan180;
        public Point2d CenterPoint => Sub.CenterPoint;
        public Point2d PassThroughPoint1 => Sub.PassThroughPoint1;
        public double PIStation => Sub.PIStation;
    }

    public partial class AlignmentSpiral : AlignmentSingle<AlignmentSubEntitySpiral>
    {
        public override AlignmentEntityType EntityType => AlignmentEntityType.Spiral;
        [JsonProperty]
        public double RadiusIn { get => Sub.RadiusIn; set => Sub.RadiusIn = value; }
        [JsonProperty]
        public double RadiusOut { get => Sub.RadiusOut; set => Sub.RadiusOut = value; }
        [JsonProperty]
        public bool Clockwise { get => Sub.Clockwise; set => Sub.Clockwise = value; }
        public double A => Sub.A;
        public SpiralType SpiralDefinition => Sub.SpiralDefinition;
        public SpiralDirectionType Direction => Sub.Direction;
        public SpiralCurveType CurveType => Sub.CurveType;
    }

    /// <summary>A group of sub-entities; its entity type follows from the kinds of its pieces, in order.</summary>
    public abstract partial class AlignmentGroup : AlignmentCurve
    {
        private static readonly Dictionary<string, AlignmentEntityType> Kinds = new Dictionary<string, AlignmentEntityType>
        {
            ["SCS"] = AlignmentEntityType.SpiralCurveSpiral, ["SLS"] = AlignmentEntityType.SpiralLineSpiral,
            ["SL"] = AlignmentEntityType.SpiralLine, ["LS"] = AlignmentEntityType.LineSpiral,
            ["SC"] = AlignmentEntityType.SpiralCurve, ["CS"] = AlignmentEntityType.CurveSpiral,
            ["SSCSS"] = AlignmentEntityType.SpiralSpiralCurveSpiralSpiral, ["SCSCS"] = AlignmentEntityType.SpiralCurveSpiralCurveSpiral,
            ["SCSSCS"] = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral, ["SS"] = AlignmentEntityType.SpiralSpiral,
            ["SSC"] = AlignmentEntityType.SpiralSpiralCurve, ["CSS"] = AlignmentEntityType.CurveSpiralSpiral,
            ["SCSS"] = AlignmentEntityType.SpiralCurveSpiralSpiral, ["CLC"] = AlignmentEntityType.CurveLineCurve,
            ["CC"] = AlignmentEntityType.CurveReverseCurve, ["CCC"] = AlignmentEntityType.CurveCurveReverseCurve,
        };

        [JsonProperty]
        internal List<AlignmentSubEntity> SubEntities { get => Parts; set => Parts = value; }

        public override AlignmentEntityType EntityType =>
            Kinds.TryGetValue(string.Concat(Parts.Select(p => "LCS"[(int)p.SubEntityType])), out var t) ? t : AlignmentEntityType.MultipleSegments;

        /// <summary>The first piece when it is a spiral; the last when it is a spiral after another piece.</summary>
        protected AlignmentSubEntitySpiral FirstSpiral => Part<AlignmentSubEntitySpiral>(0);
        protected AlignmentSubEntitySpiral LastSpiral => Parts.Count > 1 ? Part<AlignmentSubEntitySpiral>(Parts.Count - 1) : null;
    }

    public partial class AlignmentSCS : AlignmentGroup
    {
        public AlignmentSubEntitySpiral SpiralIn => FirstSpiral;
        public AlignmentSubEntityArc Arc => Parts.OfType<AlignmentSubEntityArc>().FirstOrDefault();
        public AlignmentSubEntitySpiral SpiralOut => LastSpiral;
    }

    public partial class AlignmentSTS : AlignmentGroup
    {
        public AlignmentSubEntitySpiral SpiralIn => FirstSpiral;
        public AlignmentSubEntityLine Tangent => Parts.OfType<AlignmentSubEntityLine>().FirstOrDefault();
        public AlignmentSubEntitySpiral SpiralOut => LastSpiral;
    }

    public partial class AlignmentSSCSS : AlignmentGroup
    {
        public AlignmentSubEntitySpiral Spiral1 => Part<AlignmentSubEntitySpiral>(0);
        public AlignmentSubEntitySpiral Spiral2 => Part<AlignmentSubEntitySpiral>(1);
        public AlignmentSubEntityArc Arc => Part<AlignmentSubEntityArc>(2);
        public AlignmentSubEntitySpiral Spiral3 => Part<AlignmentSubEntitySpiral>(3);
        public AlignmentSubEntitySpiral Spiral4 => Part<AlignmentSubEntitySpiral>(4);
    }

    public partial class AlignmentSCSCS : AlignmentGroup
    {
        public AlignmentSubEntitySpiral Spiral1 => Part<AlignmentSubEntitySpiral>(0);
        public AlignmentSubEntityArc Arc1 => Part<AlignmentSubEntityArc>(1);
        public AlignmentSubEntitySpiral Spiral2 => Part<AlignmentSubEntitySpiral>(2);
        public AlignmentSubEntityArc Arc2 => Part<AlignmentSubEntityArc>(3);
        public AlignmentSubEntitySpiral Spiral3 => Part<AlignmentSubEntitySpiral>(4);
    }

    public partial class AlignmentSCSSCS : AlignmentGroup
    {
        public AlignmentSubEntitySpiral Spiral1 => Part<AlignmentSubEntitySpiral>(0);
        public AlignmentSubEntityArc Arc1 => Part<AlignmentSubEntityArc>(1);
        public AlignmentSubEntitySpiral Spiral2 => Part<AlignmentSubEntitySpiral>(2);
        public AlignmentSubEntitySpiral Spiral3 => Part<AlignmentSubEntitySpiral>(3);
        public AlignmentSubEntityArc Arc2 => Part<AlignmentSubEntityArc>(4);
        public AlignmentSubEntitySpiral Spiral4 => Part<AlignmentSubEntitySpiral>(5);
    }

    public partial class AlignmentCTC : AlignmentGroup
    {
        public AlignmentSubEntityArc Arc1 => Part<AlignmentSubEntityArc>(0);
        public AlignmentSubEntityLine Tangent => Part<AlignmentSubEntityLine>(1);
        public AlignmentSubEntityArc Arc2 => Part<AlignmentSubEntityArc>(2);
    }
}
