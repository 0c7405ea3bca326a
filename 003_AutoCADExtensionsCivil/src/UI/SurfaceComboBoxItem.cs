/*
 * Combo box item for one surface id. It gives the base a new SelectedSurface and exposes that
 * object's SurfaceName, which stays empty until a non-null id has been read.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SurfaceComboBoxItem : ComboBoxItem<Surface>
    {
        public string SurfaceName => ((SelectedSurface)selectedDBObject).SurfaceName;

        static SurfaceComboBoxItem()
        {
            UpdateMetadata(typeof(SurfaceComboBoxItem));
        }

        public SurfaceComboBoxItem(ObjectId<Surface> surfaceId) : base(surfaceId, new SelectedSurface()) { }
    }
}
