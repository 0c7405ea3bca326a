/*
 * Holds the display name of a surface, read from the drawing in a read-only transaction each time
 * UpdateFromObjectId is called.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectedSurface :
        ISelectedDbObject<Surface>
    {
        public string SurfaceName { get; private set; } = string.Empty;

        public void UpdateFromObjectId(ObjectId<Surface> surfaceId)
        {
            // A null id skips the read, so the previous name is kept; before any read that name is
            // empty.
            if (!surfaceId.IsNull)
            {
                TransactionHelper.Wrap(ta =>
                {
                    using (var surface = surfaceId.GetObject(ta, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
                    {
                        SurfaceName = surface.Name;
                    }
                }, false, false);
            }
        }
    }
}
