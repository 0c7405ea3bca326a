// Stand-in for the AutoCAD / Civil 3D API (alignments of Autodesk.Civil.DatabaseServices): written from what the project calls.
// An alignment is laid out from "StartPoint" and "StartDirection" (radians from the X axis): its entities follow one
// another, each starting where the one before ends. Stations start at "StartingStation". Offsets are positive to the right.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    /// <summary>Thrown when a point projects onto no part of an alignment.</summary>
    public partial class PointNotOnEntityException : System.ArgumentException
    {
        public PointNotOnEntityException(string message) : base(message) { }
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public ObjectIdCollection GetAlignmentIds() => IdsOf<DatabaseServices.Alignment>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum AlignmentType
    {
        Centerline = 1, Offset = 2, CurbReturn = 3, Utility = 4, Rail = 5,
    }

    [Flags]
    public enum StationTypes
    {
        /// <summary>Stations at every multiple of the interval given, with the start and the end.</summary>
        Regular = 1,
        /// <summary>The start and end of every entity and sub-entity.</summary>
        AllGeometryPoints = 2,
    }

    public partial class Station
    {
        internal Station(double rawStation, Point3d location, StationTypes type) { RawStation = rawStation; Location = location; StationType = type; }
        public double RawStation { get; }
        public Point3d Location { get; }
        public StationTypes StationType { get; }
        public override string ToString() => RawStation.ToString(System.Globalization.CultureInfo.InvariantCulture);
    }

    public partial struct RailCANTInfo
    {
        internal RailCANTInfo(double station, double applied) { Station = station; AppliedCANT = applied; }
        public double Station { get; }
        /// <summary>The cant applied at the station, in the drawing's units (metres).</summary>
        public double AppliedCANT { get; }
    }

    /// <summary>The cant of a rail alignment: given at stations in the drawing, straight between them.</summary>
    public partial class RailAlignmentInfo
    {
        private readonly List<double[]> _cant;
        internal RailAlignmentInfo(List<double[]> cant) { _cant = cant.OrderBy(c => c[0]).ToList(); }

        public RailCANTInfo GetCantInfoAtStation(double station)
        {
            if (_cant.Count == 0) throw new ArgumentException("The alignment has no cant");
            if (station < _cant[0][0] - 1e-9 || station > _cant[_cant.Count - 1][0] + 1e-9) throw new ArgumentException("Station out of the cant's range");
            for (int i = 1; i < _cant.Count; i++)
                if (station <= _cant[i][0])
                {
                    double s0 = _cant[i - 1][0], s1 = _cant[i][0], t = s1 == s0 ? 1 : (station - s0) / (s1 - s0);
                    return new RailCANTInfo(station, _cant[i - 1][1] + t * (_cant[i][1] - _cant[i - 1][1]));
                }
            return new RailCANTInfo(station, _cant[0][1]);
        }
    }

    /// <summary>The entities of an alignment in order, with their ids (1, 2, ...).</summary>
    public partial class AlignmentEntityCollection : IEnumerable<AlignmentEntity>
    {
        private readonly Alignment _owner;
        internal AlignmentEntityCollection(Alignment owner) { _owner = owner; }
        private List<AlignmentEntity> Items => _owner.Laid();

        public int Count => Items.Count;
        public int FirstEntity => Items.Count == 0 ? 0 : Items[0].EntityId;
        public int LastEntity => Items.Count == 0 ? 0 : Items[Items.Count - 1].EntityId;
        public AlignmentEntity this[int index] => Items[index];
        public AlignmentEntity GetEntityByOrder(int index) =>
            index >= 0 && index < Items.Count ? Items[index] : throw new ArgumentOutOfRangeException(nameof(index));
        public AlignmentEntity EntityAtId(int entityId) =>
            Items.FirstOrDefault(e => e.EntityId == entityId) ?? throw new ArgumentException("No entity with id " + entityId);

        /// <summary>The entity the station falls on; at a joint, the one that starts there.</summary>
        public AlignmentEntity EntityAtStation(double station)
        {
            var c = Items.Cast<AlignmentCurve>().ToList();
            if (c.Count == 0 || station < c[0].StartStation - 1e-6 || station > c[c.Count - 1].EndStation + 1e-6)
                throw new ArgumentException("Station out of the alignment's range");
            return c.LastOrDefault(e => e.StartStation <= station + 1e-9) ?? c[0];
        }

        public IEnumerator<AlignmentEntity> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    public partial class Alignment : Entity
    {
        private List<AlignmentEntity> _entities = new List<AlignmentEntity>();
        private bool _laid;

        public Alignment() { Entities = new AlignmentEntityCollection(this); }

        [JsonProperty]
        public AlignmentType AlignmentType { get; set; } = AlignmentType.Centerline;
        [JsonProperty]
        public double StartingStation { get; set; }
        [JsonProperty("StartPoint")]
        internal Point2d Origin { get; set; }
        [JsonProperty("StartDirection")]
        internal double OriginDirection { get; set; }
        [JsonProperty("Entities")]
        internal List<AlignmentEntity> EntitiesInFile { get => _entities; set { _entities = value; _laid = false; } }
        /// <summary>Cant as [station, cant] pairs; a rail alignment without them has no cant.</summary>
        [JsonProperty("Cant")]
        internal List<double[]> Cant { get; set; } = new List<double[]>();

        public AlignmentEntityCollection Entities { get; }
        public double Length => Parts.Sum(p => p.Length);
        public double EndingStation => StartingStation + Length;

        /// <summary>The cant data; only a rail alignment has it.</summary>
        public RailAlignmentInfo RailAlignmentInfo => AlignmentType == AlignmentType.Rail
            ? new RailAlignmentInfo(Cant) : throw new InvalidOperationException("The alignment is not a rail alignment");

        /// <summary>Lays the entities out end to end (ids, stations, points, directions) and gives them.</summary>
        internal List<AlignmentEntity> Laid()
        {
            if (_laid) return _entities;
            double station = StartingStation, direction = OriginDirection;
            var point = Origin;
            for (int i = 0; i < _entities.Count; i++)
            {
                var e = _entities[i];
                e.Owner = this;
                e.EntityId = i + 1;
                e.EntityBefore = i;
                e.EntityAfter = i + 1 < _entities.Count ? i + 2 : 0;
                foreach (var p in e.Parts)
                {
                    p.Start = station;
                    p.Origin = point;
                    p.Direction0 = direction;
                    point = p.PointAt(p.Length);
                    direction = p.DirectionAt(p.Length);
                    station += p.Length;
                }
            }
            _laid = true;
            return _entities;
        }

        internal IEnumerable<AlignmentSubEntity> Parts => Laid().SelectMany(e => e.Parts);

        /// <summary>The piece the station falls on, and the distance from its start.</summary>
        private (AlignmentSubEntity part, double s) At(double station)
        {
            if (station < StartingStation - 1e-6 || station > EndingStation + 1e-6) throw new ArgumentException("Station out of the alignment's range");
            var part = Parts.LastOrDefault(p => p.StartStation <= station + 1e-9) ?? Parts.First();
            return (part, Math.Max(0, Math.Min(part.Length, station - part.StartStation)));
        }

        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            var (part, s) = At(station);
            var p = part.PointAt(s);
            var t = part.DirectionAt(s);
            easting = p.X + offset * Math.Sin(t);
            northing = p.Y - offset * Math.Cos(t);
        }

        /// <summary>The nearest point of the alignment to the target: its piece, distance on it, and whether the target lies beyond an end.</summary>
        private (AlignmentSubEntity part, double s, bool beyond) Project(Point2d target)
        {
            var parts = Parts.ToList();
            if (parts.Count == 0) throw new PointNotOnEntityException("The alignment has no entities");
            AlignmentSubEntity best = null;
            double bestS = 0, bestD = double.MaxValue;
            foreach (var p in parts)
                for (int i = 0; i <= 64; i++)
                {
                    var d = p.PointAt(i * p.Length / 64).DistanceTo(target);
                    if (d < bestD) { bestD = d; best = p; bestS = i * p.Length / 64; }
                }
            double a = Math.Max(0, bestS - best.Length / 64), b = Math.Min(best.Length, bestS + best.Length / 64);
            for (int i = 0; i < 80; i++)
            {
                double m1 = a + (b - a) / 3, m2 = b - (b - a) / 3;
                if (best.PointAt(m1).DistanceTo(target) < best.PointAt(m2).DistanceTo(target)) b = m2; else a = m1;
            }
            double s = (a + b) / 2, t = best.DirectionAt(s);
            var q = best.PointAt(s);
            double along = (target.X - q.X) * Math.Cos(t) + (target.Y - q.Y) * Math.Sin(t);
            bool beyond = (best == parts[0] && s < 1e-6 && along < -1e-6) || (best == parts[parts.Count - 1] && s > best.Length - 1e-6 && along > 1e-6);
            return (best, s, beyond);
        }

        /// <summary>Station and offset of a point: its projection onto the alignment; a point beyond either end throws.</summary>
        public void StationOffset(double easting, double northing, ref double station, ref double offset)
        {
            var target = new Point2d(easting, northing);
            var (part, s, beyond) = Project(target);
            if (beyond) throw new PointNotOnEntityException("The point is beyond the alignment's ends");
            double t = part.DirectionAt(s);
            var q = part.PointAt(s);
            station = part.StartStation + s;
            offset = (target.X - q.X) * Math.Sin(t) - (target.Y - q.Y) * Math.Cos(t);
        }

        /// <summary>The radius at the station: infinite on a tangent.</summary>
        public double GetInstantaneousRadius(double station)
        {
            var (part, s) = At(station);
            var k = part.CurvatureAt(s);
            return k == 0 ? double.PositiveInfinity : 1 / Math.Abs(k);
        }

        /// <summary>Stations of the kinds asked for, sorted; Regular ones at every multiple of the interval.</summary>
        public Station[] GetStationSet(StationTypes type) => GetStationSet(type, 100);

        public Station[] GetStationSet(StationTypes type, double majorInterval)
        {
            var list = new List<(double, StationTypes)>();
            if (type.HasFlag(StationTypes.Regular))
            {
                list.Add((StartingStation, StationTypes.Regular));
                for (double s = Math.Floor(StartingStation / majorInterval + 1) * majorInterval; s < EndingStation - 1e-9; s += majorInterval)
                    list.Add((s, StationTypes.Regular));
                list.Add((EndingStation, StationTypes.Regular));
            }
            if (type.HasFlag(StationTypes.AllGeometryPoints))
                foreach (var p in Parts) { list.Add((p.StartStation, StationTypes.AllGeometryPoints)); list.Add((p.EndStation, StationTypes.AllGeometryPoints)); }
            return list.GroupBy(x => Math.Round(x.Item1, 6)).Select(g => g.First()).OrderBy(x => x.Item1).Select(x =>
            {
                double e = 0, n = 0;
                PointLocation(x.Item1, 0, ref e, ref n);
                return new Station(x.Item1, new Point3d(e, n, 0), x.Item2);
            }).ToArray();
        }

        public ObjectIdCollection GetProfileIds() =>
            _db == null ? new ObjectIdCollection() : _db.IdsOf<Profile>(p => p.AlignmentId == ObjectId);

        // As a curve: the parameter is the distance from the alignment's start.
        public override double EndParam => Length;
        public override Point3d GetPointAtParameter(double value)
        {
            double e = 0, n = 0;
            PointLocation(StartingStation + value, 0, ref e, ref n);
            return new Point3d(e, n, 0);
        }
        public override double GetDistanceAtParameter(double value) => value;
        public override double GetParameterAtDistance(double dist) => dist;
        public override double GetParameterAtPoint(Point3d point)
        {
            var (part, s, _) = Project(new Point2d(point.X, point.Y));
            return part.StartStation + s - StartingStation;
        }
        public override Vector3d GetFirstDerivative(double value)
        {
            var (part, s) = At(StartingStation + value);
            var t = part.DirectionAt(s);
            return new Vector3d(Math.Cos(t), Math.Sin(t), 0);
        }
    }
}
