// Stand-in for the AutoCAD / Civil 3D API (corridors of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "Corridor" lists its "Baselines", each built on an alignment ("AlignmentId") or on a feature line ("FeatureLineId").
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public DatabaseServices.CorridorCollection CorridorCollection => new DatabaseServices.CorridorCollection(IdsOf<DatabaseServices.Corridor>());
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>The ids of the drawing's corridors.</summary>
    public partial class CorridorCollection : IEnumerable<ObjectId>
    {
        private readonly ObjectIdCollection _ids;
        internal CorridorCollection(ObjectIdCollection ids) { _ids = ids; }
        public int Count => _ids.Count;
        public IEnumerator<ObjectId> GetEnumerator() => _ids.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _ids.GetEnumerator();
    }

    public partial class Corridor : Entity
    {
        [JsonProperty]
        public List<Baseline> Baselines { get; private set; } = new List<Baseline>();
    }

    public abstract partial class BaseBaseline
    {
        [JsonProperty]
        public ObjectId AlignmentId { get; set; }
    }

    public partial class Baseline : BaseBaseline
    {
        [JsonProperty]
        public ObjectId FeatureLineId { get; set; }
        public bool IsFeatureLineBased() => !FeatureLineId.IsNull;
    }

    /// <summary>A point of a corridor's feature line (only named as a type by the project).</summary>
    public partial class FeatureLinePoint
    {
        public ObjectId CorridorId { get; }
        public bool IsBreak { get; }
        public double Offset { get; }
        public double Station { get; }
        public Point3d XYZ { get; }
    }
}
