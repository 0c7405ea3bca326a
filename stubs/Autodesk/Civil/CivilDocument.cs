// Stand-in for the AutoCAD / Civil 3D API (Autodesk.Civil.ApplicationServices and the Civil entity base): written from what the project calls.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public static partial class CivilApplication
    {
        /// <summary>The Civil side of the active drawing.</summary>
        public static CivilDocument ActiveDocument =>
            CivilDocument.GetCivilDocument(AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database);
    }

    /// <summary>The Civil side of a drawing: its Civil objects are found among the database's objects by type.</summary>
    public sealed partial class CivilDocument
    {
        private static readonly Dictionary<Database, CivilDocument> Documents = new Dictionary<Database, CivilDocument>();
        private CivilDocument(Database database) { Database = database; }

        public Database Database { get; }

        public static CivilDocument GetCivilDocument(Database database)
        {
            if (database == null) return null;
            lock (Documents)
            {
                if (!Documents.TryGetValue(database, out var doc)) Documents[database] = doc = new CivilDocument(database);
                return doc;
            }
        }

        /// <summary>The ids of the drawing's live objects of type T, in drawing order.</summary>
        internal ObjectIdCollection IdsOf<T>() where T : DBObject => Database.IdsOf<T>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>Base of the Civil entities (it shares its simple name with the AutoCAD one, as in the host).</summary>
    public abstract partial class Entity : Autodesk.AutoCAD.DatabaseServices.Curve
    {
        [JsonProperty(Order = -6)]
        public string Name { get; set; } = "";
        [JsonProperty]
        public string Description { get; set; } = "";
        [JsonProperty]
        public string StyleName { get; set; } = "Standard";
        public string DisplayName => Name;
    }
}
