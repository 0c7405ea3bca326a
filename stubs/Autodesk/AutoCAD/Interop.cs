// Stand-in for the AutoCAD / Civil 3D API (the COM objects of Autodesk.AutoCAD.Interop, as plain classes): written from what the project calls.
// There is no COM here: Application.AcadApplication gives these objects, which late-bound calls reach as they are.
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using AcDocument = Autodesk.AutoCAD.ApplicationServices.Document;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        /// <summary>The application's automation object (typed as an object, as the project calls it late-bound).</summary>
        public static object AcadApplication { get; } = new Interop.AcadApplication();
    }
}

namespace Autodesk.AutoCAD.Interop
{
    public partial class AcadApplication
    {
        public AcadDocument ActiveDocument
        {
            get
            {
                var doc = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                return doc == null ? null : new AcadDocument(doc);
            }
        }
    }

    /// <summary>An open drawing seen through automation: its file name, its full path and its objects.</summary>
    public partial class AcadDocument
    {
        private readonly AcDocument _doc;
        internal AcadDocument(AcDocument doc) { _doc = doc; }

        public string Name => System.IO.Path.GetFileName(_doc.Name);
        public string FullName => _doc.Name;

        /// <summary>The object with the handle (hex); an unknown handle throws.</summary>
        public object HandleToObject(string handle) =>
            Wrap(_doc.Database.Objects.FirstOrDefault(o => !o.IsErased && o.Handle.ToString().Equals(handle, StringComparison.OrdinalIgnoreCase)), handle);

        /// <summary>The object with the id (the ObjectId's OldId).</summary>
        public object ObjectIdToObject(long objectID) =>
            Wrap(_doc.Database.Objects.FirstOrDefault(o => !o.IsErased && o.ObjectId.OldId == objectID), objectID.ToString());

        private static object Wrap(DBObject obj, string key)
        {
            if (obj == null) throw new ArgumentException("No object " + key + " in the drawing");
            return obj is Entity e ? new Common.AcadEntity(e) : (object)obj;
        }
    }
}

namespace Autodesk.AutoCAD.Interop.Common
{
    public partial class AcadEntity
    {
        private readonly Entity _entity;
        internal AcadEntity(Entity entity) { _entity = entity; }

        public string Handle => _entity.Handle.ToString();

        /// <summary>Shows the entity highlighted, or takes the highlight off.</summary>
        public void Highlight(bool highlightFlag)
        {
            if (highlightFlag) _entity.Highlight(); else _entity.Unhighlight();
        }
    }
}
