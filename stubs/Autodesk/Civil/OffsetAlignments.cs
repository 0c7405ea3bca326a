// Stand-in for the AutoCAD / Civil 3D API (offset alignments of Autodesk.Civil.DatabaseServices): written from what the project calls.
// An offset alignment is laid out from its own entities, as any alignment; it names its parent in "ParentAlignmentId"
// and, with "DynamicUpdate": true, follows the parent's changes.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        [JsonProperty]
        internal ObjectId ParentAlignmentId { get; set; }
        [JsonProperty]
        internal bool DynamicUpdate { get; set; }

        /// <summary>The drawing's alignments that offset this one (only those that follow its changes, when asked).</summary>
        public ObjectIdCollection GetChildOffsetAlignmentIds(bool onlyDynamicUpdate) =>
            new ObjectIdCollection((Database?.Objects ?? Enumerable.Empty<DBObject>()).OfType<Alignment>()
                .Where(a => !a.IsErased && a.ParentAlignmentId == ObjectId && (a.DynamicUpdate || !onlyDynamicUpdate)).Select(a => a.ObjectId));
    }
}
