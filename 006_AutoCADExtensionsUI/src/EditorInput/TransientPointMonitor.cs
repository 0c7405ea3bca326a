using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using System;

namespace AutoCAD.Extensions.EditorInput
{
    /// <summary>
    /// Shows an entity as transient graphics and, as the cursor moves, hands its point to the update, which may
    /// change the entity; the entity is redrawn after each update. Disposing it takes the entity away again.
    /// </summary>
    public sealed class TransientPointMonitor : IDisposable
    {
        private readonly Editor _editor;
        private readonly Entity _transient;
        private readonly Action<Point3d> _update;

        public TransientPointMonitor(Editor editor, Entity transient, Action<Point3d> update)
        {
            _editor = editor;
            _transient = transient;
            _update = update;
            TransientManager.CurrentTransientManager.AddTransient(_transient, TransientDrawingMode.DirectShortTerm, 128, new IntegerCollection());
            _editor.PointMonitor += OnPointMonitor;
        }

        private void OnPointMonitor(object sender, PointMonitorEventArgs e)
        {
            _update(e.Context.ComputedPoint);
            TransientManager.CurrentTransientManager.UpdateTransient(_transient, new IntegerCollection());
        }

        public void Dispose()
        {
            _editor.PointMonitor -= OnPointMonitor;
            TransientManager.CurrentTransientManager.EraseTransient(_transient, new IntegerCollection());
        }
    }
}
