// Stand-in for the AutoCAD / Civil 3D API (the current view: ViewTableRecord, Editor.GetCurrentView): written from what the project calls.
using System;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A view: where it looks from and at, its twist, and the size and centre of what it shows.</summary>
    public partial class ViewTableRecord : Runtime.RXObject
    {
        public double ViewTwist { get; set; }
        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;
        public Point3d Target { get; set; }
        public double Width { get; set; } = 1;
        public double Height { get; set; } = 1;
        public Point2d CenterPoint { get; set; }

        internal ViewTableRecord Copy() => (ViewTableRecord)MemberwiseClone();
    }

    public partial struct Extents3d
    {
        /// <summary>The box of the eight corners once transformed.</summary>
        public void TransformBy(Matrix3d transform)
        {
            Point3d a = MinPoint, b = MaxPoint;
            var corners = (from x in new[] { a.X, b.X } from y in new[] { a.Y, b.Y } from z in new[] { a.Z, b.Z }
                           select transform.Apply(new Point3d(x, y, z))).ToList();
            MinPoint = MaxPoint = corners[0];
            foreach (var p in corners) AddPoint(p);
        }
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        private ViewTableRecord _view;

        /// <summary>A copy of the view the drawing is shown in; the first one looks down at the origin.</summary>
        public ViewTableRecord GetCurrentView() => (_view ?? new ViewTableRecord()).Copy();
        /// <summary>Keeps a copy of the view; the host has no drawing window, so it tells the new view on the command line.</summary>
        public void SetCurrentView(ViewTableRecord value)
        {
            _view = value.Copy();
            StandIn.Session.Write(string.Format(CultureInfo.InvariantCulture, "{0}View: center ({1:0.###},{2:0.###}), width {3:0.###}, height {4:0.###}{0}",
                Environment.NewLine, value.CenterPoint.X, value.CenterPoint.Y, value.Width, value.Height));
        }
    }
}
