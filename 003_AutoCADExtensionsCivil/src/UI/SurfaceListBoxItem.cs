/*
 * List box item for one surface id, backed by a new SelectedSurface object that the base
 * ListBoxItem<Surface> receives along with the id.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SurfaceListBoxItem : ListBoxItem<Surface>
    {
        public SurfaceListBoxItem(ObjectId<Surface> surfaceId) : base(surfaceId, new SelectedSurface()) { }

        static SurfaceListBoxItem()
        {
            UpdateMetadata(typeof(SurfaceListBoxItem));
        }
    }
}
