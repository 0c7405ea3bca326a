// Stand-in for the AutoCAD / Civil 3D API (superelevation of Autodesk.Civil.DatabaseServices): written from what the project calls.
// An alignment's "SuperelevationCurves" each list their "CriticalStations", whose "Slopes" and "SmoothingLengths" are
// given by cross segment name; between critical stations a segment's slope changes linearly.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    public enum SuperelevationCrossSegmentType
    {
        CROSS_SLOPE_LEFT_SHOULDER = 0,
        CROSS_SLOPE_LEFT_TRAVELWAY = 1,
        CROSS_SLOPE_LEFT_EDGE_OF_TRAVELWAY = 2,
        CROSS_SLOPE_LEFT_LANE = 3,
        CROSS_SLOPE_RIGHT_SHOULDER = 256,
        CROSS_SLOPE_RIGHT_TRAVELWAY = 257,
        CROSS_SLOPE_RIGHT_EDGE_OF_TRAVELWAY = 258,
        CROSS_SLOPE_RIGHT_LANE = 259,
    }

    public enum SuperelevationCriticalStationType
    {
        NORMAL_BEGIN = 1, NORMAL_END, FULL_SUPER_BEGIN, FULL_SUPER_END, PROFILE_BEGIN, PROFILE_END, TANGENT_BEGIN, TANGENT_END,
        NORMAL_CROWN_BEGIN, NORMAL_CROWN_END, NORMAL_SUPER_BEGIN, NORMAL_SUPER_END, REVOLVE_BEGIN, REVOLVE_END,
        FADE_NORMAL_CROWN, LOW_EDGE_OF_TRAVELWAY_COINCIDENCE, MANUAL, REVERSE_NORMAL_CROWN, SUPER_ELEVATION_BREAK_OVER,
    }

    public enum SuperelevationTransitionRegionType { None = 0, Runout = 1, Runoff = 2, FullSuper = 3 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class SuperelevationCriticalStation
    {
        internal SuperelevationCurve Curve;
        [JsonProperty(Order = -2)]
        public double Station { get; set; }
        [JsonProperty(Order = -1)]
        public SuperelevationCriticalStationType StationType { get; set; }
        [JsonProperty]
        public SuperelevationTransitionRegionType TransitionRegionType { get; set; }
        [JsonProperty]
        public string TransitionDescription { get; set; } = "";
        [JsonProperty]
        internal Dictionary<SuperelevationCrossSegmentType, double> Slopes { get; set; } = new Dictionary<SuperelevationCrossSegmentType, double>();
        [JsonProperty]
        internal Dictionary<SuperelevationCrossSegmentType, double> SmoothingLengths { get; set; } = new Dictionary<SuperelevationCrossSegmentType, double>();

        public ObjectId ParentAlignmentId => Curve.ParentAlignmentId;
        public string SuperelevationCurveName => Curve.Name;

        /// <summary>The segment's slope here; a segment the station doesn't set throws.</summary>
        public double GetSlope(SuperelevationCrossSegmentType segment) =>
            Slopes.TryGetValue(segment, out var v) ? v : throw new ArgumentException("No slope for " + segment + " at this station");
        public double GetSmoothingLength(SuperelevationCrossSegmentType segment) =>
            SmoothingLengths.TryGetValue(segment, out var v) ? v : throw new ArgumentException("No smoothing length for " + segment + " at this station");
    }

    public partial class SuperelevationCurve
    {
        internal Alignment Owner;
        private List<SuperelevationCriticalStation> _stations = new List<SuperelevationCriticalStation>();
        [JsonProperty(Order = -3)]
        public string Name { get; set; } = "";
        [JsonProperty(Order = -2)]
        public double StartStation { get; set; }
        [JsonProperty(Order = -1)]
        public double EndStation { get; set; }
        [JsonProperty]
        internal List<SuperelevationCriticalStation> CriticalStations
        {
            get => _stations;
            set { _stations = value; foreach (var s in value) s.Curve = this; }
        }
        public ObjectId ParentAlignmentId => Owner?.ObjectId ?? ObjectId.Null;
    }

    public partial class SuperelevationCurveCollection : IEnumerable<SuperelevationCurve>
    {
        private readonly List<SuperelevationCurve> _items;
        internal SuperelevationCurveCollection(List<SuperelevationCurve> items) { _items = items; }
        public int Count => _items.Count;
        public SuperelevationCurve this[int index] => _items[index];
        public IEnumerator<SuperelevationCurve> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public partial class SuperelevationCriticalStationCollection : IEnumerable<SuperelevationCriticalStation>
    {
        private readonly List<SuperelevationCriticalStation> _items;
        internal SuperelevationCriticalStationCollection(IEnumerable<SuperelevationCriticalStation> items) { _items = items.ToList(); }
        public int Count => _items.Count;
        public SuperelevationCriticalStation this[int index] => _items[index];
        public IEnumerator<SuperelevationCriticalStation> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public partial class Alignment
    {
        private List<SuperelevationCurve> _superCurves = new List<SuperelevationCurve>();

        [JsonProperty("SuperelevationCurves")]
        internal List<SuperelevationCurve> SuperelevationCurvesInFile
        {
            get => _superCurves.Count == 0 ? null : _superCurves;
            set { _superCurves = value; foreach (var c in value) c.Owner = this; }
        }

        public SuperelevationCurveCollection SuperelevationCurves => new SuperelevationCurveCollection(_superCurves);

        /// <summary>The critical stations of every superelevation curve, in station order.</summary>
        public SuperelevationCriticalStationCollection SuperelevationCriticalStations =>
            new SuperelevationCriticalStationCollection(_superCurves.SelectMany(c => c.CriticalStations).OrderBy(s => s.Station));

        /// <summary>The segment's slope at the station, straight between the critical stations that set it (the end values beyond them).</summary>
        public double GetCrossSlopeAtStation(double station, SuperelevationCrossSegmentType segment, bool add)
        {
            var pts = SuperelevationCriticalStations.Where(s => s.Slopes.ContainsKey(segment)).Select(s => (s.Station, s.Slopes[segment])).ToList();
            if (pts.Count == 0) throw new InvalidOperationException("The alignment has no superelevation for " + segment);
            if (station <= pts[0].Item1) return pts[0].Item2;
            for (int i = 1; i < pts.Count; i++)
                if (station <= pts[i].Item1)
                {
                    var (s0, v0) = pts[i - 1];
                    var (s1, v1) = pts[i];
                    return s1 == s0 ? v1 : v0 + (v1 - v0) * (station - s0) / (s1 - s0);
                }
            return pts[pts.Count - 1].Item2;
        }
    }
}
