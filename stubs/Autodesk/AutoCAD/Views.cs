// Stand-in for the AutoCAD / Civil 3D API (views of the drawing window): written from what the project calls.
// The host has no drawing window: the editor keeps its current view, and a new view is told on the command line.
using System;
using System.Globalization;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A view: the drawing's area shown, by its centre and size, looking at the target.</summary>
    public partial class ViewTableRecord : SymbolTableRecord
    {
        public Point3d Target { get; set; }
        public Point2d CenterPoint { get; set; }
        public double Width { get; set; } = 1;
        public double Height { get; set; } = 1;
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        private DatabaseServices.ViewTableRecord _view = new DatabaseServices.ViewTableRecord();

        /// <summary>A copy of the current view.</summary>
        public DatabaseServices.ViewTableRecord GetCurrentView() => new DatabaseServices.ViewTableRecord
        {
            Target = _view.Target, CenterPoint = _view.CenterPoint, Width = _view.Width, Height = _view.Height,
        };

        public void SetCurrentView(DatabaseServices.ViewTableRecord value)
        {
            _view = new DatabaseServices.ViewTableRecord { Target = value.Target, CenterPoint = value.CenterPoint, Width = value.Width, Height = value.Height };
            StandIn.Session.Write(string.Format(CultureInfo.InvariantCulture, "{0}View: center ({1:0.###},{2:0.###}), width {3:0.###}, height {4:0.###}{0}",
                Environment.NewLine, value.CenterPoint.X, value.CenterPoint.Y, value.Width, value.Height));
        }
    }
}
