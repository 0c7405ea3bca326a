// Stand-in for the AutoCAD / Civil 3D API (transient graphics and the point monitor of the editor): written from what the project calls.
// This host draws nothing: the transient manager keeps the entities shown, and the point monitor reports the points
// typed at a point prompt, the stand-in's cursor.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Geometry
{
    public partial class IntegerCollection : List<int> { }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum TransientDrawingMode { DirectShortTerm }

    public partial class TransientManager
    {
        private readonly List<Entity> _shown = new List<Entity>();
        public static TransientManager CurrentTransientManager { get; } = new TransientManager();

        public bool AddTransient(Entity entity, TransientDrawingMode mode, int subDrawingMode, IntegerCollection viewportNumbers)
        {
            if (_shown.Contains(entity)) return false;
            _shown.Add(entity);
            return true;
        }

        public void UpdateTransient(Entity entity, IntegerCollection viewportNumbers) { }

        public bool EraseTransient(Entity entity, IntegerCollection viewportNumbers) => _shown.Remove(entity);
    }
}

namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);

    public partial class PointMonitorEventArgs : EventArgs
    {
        internal PointMonitorEventArgs(Point3d point) { Context = new InputPointContext(point); }
        public InputPointContext Context { get; }
    }

    public partial class InputPointContext
    {
        internal InputPointContext(Point3d point) { ComputedPoint = point; }
        public Point3d ComputedPoint { get; }
    }

    public sealed partial class Editor
    {
        /// <summary>Raised as the cursor moves over the drawing: here, as a point is typed at a point prompt.</summary>
        public event PointMonitorEventHandler PointMonitor;

        private void OnPointMonitor(Point3d point) => PointMonitor?.Invoke(this, new PointMonitorEventArgs(point));
    }
}
