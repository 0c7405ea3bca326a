// Stand-in for the AutoCAD / Civil 3D API (entities of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A drawable object that a block (model space, a layout, a block definition) owns.</summary>
    public abstract partial class Entity : DBObject
    {
        [JsonProperty(Order = -4)]
        public string Layer { get; set; } = "0";
        [JsonProperty(Order = -3)]
        public Colors.Color Color { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256);
        [JsonProperty]
        public string Linetype { get; set; } = "ByLayer";
        [JsonProperty]
        public string Material { get; set; } = "ByLayer";
        [JsonProperty]
        public bool Visible { get; set; } = true;

        public int ColorIndex
        {
            get => Color.ColorIndex;
            set => Color = value == 256 ? Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256)
                : value == 0 ? Colors.Color.FromColorIndex(Colors.ColorMethod.ByBlock, 0)
                : Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, (short)value);
        }

        public ObjectId LayerId
        {
            get => _db == null ? ObjectId.Null : ((LayerTable)_db.LayerTableId.GetObject(OpenMode.ForRead)).Find(Layer)?.ObjectId ?? ObjectId.Null;
            set => Layer = ((LayerTableRecord)value.GetObject(OpenMode.ForRead)).Name;
        }

        public ObjectId BlockId => OwnerId;
        public string BlockName => OwnerId.IsNull ? "" : ((BlockTableRecord)OwnerId.GetObject(OpenMode.ForRead)).Name;

        /// <summary>True while the entity is shown highlighted.</summary>
        public bool IsHighlighted { get; private set; }
        /// <summary>
        /// Only a flag is set here and nothing is redrawn, where AutoCAD's Highlight shows the
        /// entity highlighted on screen.
        /// </summary>
        public void Highlight() { IsHighlighted = true; }
        public void Unhighlight() { IsHighlighted = false; }

        /// <summary>Takes the current layer of the database the entity is in (or of the working one).</summary>
        public void SetDatabaseDefaults() => SetDatabaseDefaults(_db ?? HostApplicationServices.WorkingDatabase);
        /// <summary>
        /// Only the current layer is taken from the database and the colour is always reset to
        /// ByLayer, whereas AutoCAD also applies the current colour, linetype, lineweight and other
        /// defaults.
        /// </summary>
        public void SetDatabaseDefaults(Database db)
        {
            if (db != null && !db.Clayer.IsNull) Layer = ((LayerTableRecord)db.Clayer.GetObject(OpenMode.ForRead)).Name;
            Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByLayer, 256);
        }

        /// <summary>Points whose box is the entity's extents; an entity with none has no extents.</summary>
        protected virtual IEnumerable<Point3d> ExtentsPoints() => Enumerable.Empty<Point3d>();

        public virtual Extents3d GeometricExtents
        {
            get
            {
                var pts = ExtentsPoints().ToList();
                if (pts.Count == 0) throw new AcException(ErrorStatus.NotApplicable, "The entity has no extents");
                var e = new Extents3d(pts[0], pts[0]);
                foreach (var p in pts) e.AddPoint(p);
                return e;
            }
        }
    }

    /// <summary>A curve: the stand-in measures it by sampling its points from the start parameter to the end one.</summary>
    public abstract partial class Curve : Entity
    {
        public virtual Point3d StartPoint { get => GetPointAtParameter(StartParam); set => throw new NotSupportedException(); }
        public virtual Point3d EndPoint { get => GetPointAtParameter(EndParam); set => throw new NotSupportedException(); }
        public virtual double StartParam => 0;
        public virtual double EndParam => 1;
        public virtual bool Closed { get => false; set => throw new NotSupportedException(); }
        public virtual double Area => 0;

        public virtual Point3d GetPointAtParameter(double value) => throw new NotSupportedException(GetType().Name);

        protected const int Samples = 512;

        /// <summary>
        /// The length is summed over 512 chords, so on a curved entity it comes out slightly short
        /// of AutoCAD's exact length.
        /// </summary>
        public virtual double GetDistanceAtParameter(double value)
        {
            double d = 0, step = (value - StartParam) / Samples;
            var prev = GetPointAtParameter(StartParam);
            for (int i = 1; i <= Samples; i++)
            {
                var p = GetPointAtParameter(StartParam + i * step);
                d += prev.DistanceTo(p);
                prev = p;
            }
            return d;
        }

        /// <summary>
        /// A distance below zero or past the length yields an end parameter here, whereas AutoCAD
        /// throws for it.
        /// </summary>
        public virtual double GetParameterAtDistance(double dist)
        {
            double lo = StartParam, hi = EndParam;
            for (int i = 0; i < 60; i++)
            {
                var mid = (lo + hi) / 2;
                if (GetDistanceAtParameter(mid) < dist) lo = mid; else hi = mid;
            }
            return (lo + hi) / 2;
        }

        /// <summary>
        /// A point off the curve yields the parameter nearest to it here, whereas AutoCAD throws
        /// for a point not on the curve.
        /// </summary>
        public virtual double GetParameterAtPoint(Point3d point)
        {
            double best = StartParam, bestD = double.MaxValue, step = (EndParam - StartParam) / Samples;
            for (int i = 0; i <= Samples; i++)
            {
                var t = StartParam + i * step;
                var d = GetPointAtParameter(t).DistanceTo(point);
                if (d < bestD) { bestD = d; best = t; }
            }
            double lo = Math.Max(StartParam, best - step), hi = Math.Min(EndParam, best + step);
            for (int i = 0; i < 60; i++)
            {
                double a = lo + (hi - lo) / 3, b = hi - (hi - lo) / 3;
                if (GetPointAtParameter(a).DistanceTo(point) < GetPointAtParameter(b).DistanceTo(point)) hi = b; else lo = a;
            }
            return (lo + hi) / 2;
        }

        public virtual double GetDistAtPoint(Point3d point) => GetDistanceAtParameter(GetParameterAtPoint(point));
        public virtual Point3d GetPointAtDist(double value) => GetPointAtParameter(GetParameterAtDistance(value));
        /// <summary>
        /// The extend flag is ignored, so the result always lies within the curve, where AutoCAD
        /// with extend true may give a point on its extension.
        /// </summary>
        public virtual Point3d GetClosestPointTo(Point3d givenPoint, bool extend) => GetPointAtParameter(GetParameterAtPoint(givenPoint));

        public virtual Vector3d GetFirstDerivative(double value)
        {
            var h = (EndParam - StartParam) * 1e-6;
            double a = Math.Max(StartParam, value - h), b = Math.Min(EndParam, value + h);
            return (GetPointAtParameter(b) - GetPointAtParameter(a)) / (b - a);
        }

        public virtual Vector3d GetFirstDerivative(Point3d point) => GetFirstDerivative(GetParameterAtPoint(point));

        protected override IEnumerable<Point3d> ExtentsPoints()
        {
            var step = (EndParam - StartParam) / 64;
            for (int i = 0; i <= 64; i++) yield return GetPointAtParameter(StartParam + i * step);
        }
    }

    public partial class Line : Curve
    {
        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { StartPoint = pointer1; EndPoint = pointer2; }

        [JsonProperty]
        public override Point3d StartPoint { get; set; }
        [JsonProperty]
        public override Point3d EndPoint { get; set; }
        public override double EndParam => Length;
        public double Length => StartPoint.DistanceTo(EndPoint);
        public Vector3d Delta => EndPoint - StartPoint;
        public double Angle => Delta.Convert2d().Angle;

        public override Point3d GetPointAtParameter(double value) =>
            Length == 0 ? StartPoint : StartPoint + Delta * (value / Length);
        public override double GetDistanceAtParameter(double value) => value;
        public override double GetParameterAtDistance(double dist) => dist;
        public override double GetParameterAtPoint(Point3d point) =>
            Length == 0 ? 0 : Math.Max(0, Math.Min(Length, (point - StartPoint).DotProduct(Delta) / Length));
        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { StartPoint, EndPoint };
    }

    public partial struct Solid3dMassProperties
    {
        internal Solid3dMassProperties(double volume, Point3d centroid) { Volume = volume; Centroid = centroid; }
        public double Volume { get; }
        public Point3d Centroid { get; }
    }

    /// <summary>A 3D solid. Its volume, area and box are data that the drawing holds, given back as they are.</summary>
    public partial class Solid3d : Entity
    {
        [JsonProperty]
        public double Area { get; set; }
        [JsonProperty]
        internal double Volume { get; set; }
        [JsonProperty]
        internal Point3d Centroid { get; set; }
        [JsonProperty]
        internal Extents3d? Extents { get; set; }

        public Solid3dMassProperties MassProperties => new Solid3dMassProperties(Volume, Centroid);
        protected override IEnumerable<Point3d> ExtentsPoints() =>
            Extents.HasValue ? new[] { Extents.Value.MinPoint, Extents.Value.MaxPoint } : new[] { Centroid };
    }
}
