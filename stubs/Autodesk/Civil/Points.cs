// Stand-in for the AutoCAD / Civil 3D API (COGO points, point groups and description keys of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "CogoPoint" has its "PointNumber", "PointName" and "Location"; a "PointGroup" its "Name" and the numbers it
// includes ("IncludeNumbers"); a "PointDescriptionKeySet" lists its "Keys", each a "PointDescriptionKey" with its "Name".
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public DatabaseServices.CogoPointCollection CogoPoints => new DatabaseServices.CogoPointCollection(IdsOf<DatabaseServices.CogoPoint>());
        public ObjectIdCollection GetAllPointIds() => IdsOf<DatabaseServices.CogoPoint>();
        public DatabaseServices.PointGroupCollection PointGroups => new DatabaseServices.PointGroupCollection(IdsOf<DatabaseServices.PointGroup>());
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class CogoPointCollection : ObjectIdCollection
    {
        internal CogoPointCollection(IEnumerable<ObjectId> ids) : base(ids) { }
    }

    public partial class PointGroupCollection : ObjectIdCollection
    {
        internal PointGroupCollection(IEnumerable<ObjectId> ids) : base(ids) { }
    }

    public partial class CogoPoint : Entity
    {
        [JsonProperty]
        public uint PointNumber { get; set; }
        [JsonProperty]
        public string PointName { get; set; } = "";
        [JsonProperty]
        public Point3d Location { get; set; }
    }

    /// <summary>A named group of the drawing's COGO points: those whose numbers it includes.</summary>
    public partial class PointGroup : DBObject
    {
        [JsonProperty]
        public string Name { get; set; } = "";
        [JsonProperty]
        internal List<uint> IncludeNumbers { get; set; } = new List<uint>();

        /// <summary>The numbers of the drawing's points in the group, in ascending order.</summary>
        public uint[] GetPointNumbers() =>
            (Database?.Objects ?? Enumerable.Empty<DBObject>()).OfType<CogoPoint>().Where(p => !p.IsErased && IncludeNumbers.Contains(p.PointNumber))
                .Select(p => p.PointNumber).OrderBy(n => n).ToArray();
    }

    public partial class PointDescriptionKey : DBObject
    {
        [JsonProperty]
        internal string Name { get; set; } = "";
        public string DisplayName => Name;
    }

    /// <summary>A set of description keys; it adds its keys to the drawing as it is read.</summary>
    public partial class PointDescriptionKeySet : DBObject
    {
        [JsonProperty]
        public string Name { get; set; } = "";
        [JsonProperty]
        internal List<PointDescriptionKey> Keys { get; set; } = new List<PointDescriptionKey>();

        internal override void Loaded()
        {
            foreach (var key in Keys.Where(k => k.Database == null))
                Database.Add(key, ObjectId);
        }

        public ObjectIdCollection GetPointDescriptionKeyIds() => new ObjectIdCollection(Keys.Where(k => !k.IsErased).Select(k => k.ObjectId));
    }

    public partial class PointDescriptionKeySetCollection : ObjectIdCollection
    {
        private PointDescriptionKeySetCollection(IEnumerable<ObjectId> ids) : base(ids) { }

        public static PointDescriptionKeySetCollection GetPointDescriptionKeySets(Database database) =>
            new PointDescriptionKeySetCollection(database.IdsOf<PointDescriptionKeySet>());
    }
}
