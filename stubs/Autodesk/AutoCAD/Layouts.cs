// Stand-in for the AutoCAD / Civil 3D API (layouts and viewports of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A viewport of a layout: a window in paper space (its centre, width and height) onto model space,
    /// whose view shows the model around the view centre, ViewHeight model units high.</summary>
    public partial class Viewport : Entity
    {
        [JsonProperty]
        public Point3d CenterPoint { get; set; }
        [JsonProperty]
        public double Width { get; set; }
        [JsonProperty]
        public double Height { get; set; }
        [JsonProperty]
        public Point2d ViewCenter { get; set; }
        [JsonProperty]
        public double ViewHeight { get; set; }

        protected override IEnumerable<Point3d> ExtentsPoints()
        {
            var half = new Vector3d(Width / 2, Height / 2, 0);
            return new[] { CenterPoint - half, CenterPoint + half };
        }
    }
}
