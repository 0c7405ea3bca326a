// Stand-in for the AutoCAD / Civil 3D API (design speeds and design criteria of an alignment): written from what the project calls.
// An alignment's "DesignSpeeds" are [station, speed] pairs: each speed holds from its station to the next one.
// "CriteriaFileName" names the alignment's design-criteria file; a relative path is taken from the drawing's folder.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace Autodesk.Civil
{
    /// <summary>Thrown when an alignment entity asked for is not there.</summary>
    public partial class EntityNotFoundException : System.Exception
    {
        public EntityNotFoundException(string message) : base(message) { }
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class DesignSpeed
    {
        [JsonProperty(Order = -1)]
        public double Station { get; set; }
        [JsonProperty]
        public double Value { get; set; }
    }

    /// <summary>The design speeds of an alignment, in station order.</summary>
    public partial class DesignSpeedCollection : IEnumerable<DesignSpeed>
    {
        private readonly List<DesignSpeed> _items;
        internal DesignSpeedCollection(IEnumerable<DesignSpeed> items) { _items = items.OrderBy(d => d.Station).ToList(); }

        public int Count => _items.Count;
        public DesignSpeed this[int index] => _items[index];

        /// <summary>The design speed in force at the station: the last one set at or before it.</summary>
        public DesignSpeed GetDesignSpeed(double station) =>
            _items.LastOrDefault(d => d.Station <= station + 1e-9) ?? throw new ArgumentException("No design speed at station " + station);

        /// <summary>The highest speed in force anywhere from the start station to the end station; 0 without any.</summary>
        internal double Highest(double start, double end) =>
            _items.Where((d, i) => d.Station <= end + 1e-9 && (i + 1 == _items.Count || _items[i + 1].Station > start + 1e-9)).Select(d => d.Value).DefaultIfEmpty(0).Max();

        public IEnumerator<DesignSpeed> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public partial class Alignment
    {
        [JsonProperty("DesignSpeeds")]
        internal List<DesignSpeed> DesignSpeedsInFile { get; set; } = new List<DesignSpeed>();
        [JsonProperty("CriteriaFileName")]
        internal string CriteriaFileInFile { get; set; } = "";

        public DesignSpeedCollection DesignSpeeds => new DesignSpeedCollection(DesignSpeedsInFile);

        public string CriteriaFileName => CriteriaFileInFile == "" || Path.IsPathRooted(CriteriaFileInFile) || string.IsNullOrEmpty(_db?.Filename)
            ? CriteriaFileInFile : Path.GetFullPath(Path.Combine(Path.GetDirectoryName(_db.Filename), CriteriaFileInFile));
    }

    public abstract partial class AlignmentCurve
    {
        public double HighestDesignSpeed => Owner.DesignSpeeds.Highest(StartStation, EndStation);
    }
}
