// Stand-in for the AutoCAD / Civil 3D API (styles of Autodesk.Civil.DatabaseServices.Styles): written from what the project calls.
// A style of the drawing ({"type": "FeatureLineStyle", "Name": ...}) is read for its name only.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public StylesRoot Styles => new StylesRoot(this);
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed partial class StylesRoot
    {
        private readonly ApplicationServices.CivilDocument _document;
        internal StylesRoot(ApplicationServices.CivilDocument document) { _document = document; }
        public StyleCollection FeatureLineStyles => new StyleCollection(_document.IdsOf<FeatureLineStyle>());
    }

    public partial class StyleCollection : ObjectIdCollection
    {
        internal StyleCollection(IEnumerable<ObjectId> ids) : base(ids) { }
    }

    public partial class FeatureLineStyle : DBObject
    {
        [JsonProperty]
        public string Name { get; set; } = "";
    }
}
