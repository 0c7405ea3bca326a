// Stand-in for the AutoCAD / Civil 3D API (texts and table cells of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A single-line text: its string, insertion point, rotation (radians) and height.</summary>
    public partial class DBText : Entity
    {
        [JsonProperty]
        public string TextString { get; set; } = "";
        [JsonProperty]
        public Point3d Position { get; set; }
        [JsonProperty]
        public double Rotation { get; set; }
        [JsonProperty]
        public double Height { get; set; }
    }

    public enum CellAlignment
    {
        MiddleCenter = 5,
    }
}
