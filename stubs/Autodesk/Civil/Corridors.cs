// Stand-in for the AutoCAD / Civil 3D API (corridors of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "Corridor" lists its "Baselines", each built on the alignment that its "AlignmentId" names.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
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
    public partial class CorridorCollection : ObjectIdCollection
    {
        internal CorridorCollection(IEnumerable<ObjectId> ids) : base(ids) { }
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

    public partial class Baseline : BaseBaseline { }
}
