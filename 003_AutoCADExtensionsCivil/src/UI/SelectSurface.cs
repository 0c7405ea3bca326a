/*
 * Item provider for the surface combo and list boxes. It builds item containers with a Null id,
 * later assigns each container its surface id, and supplies the ids of the active Civil document's
 * surfaces filtered by AllowedTypes.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System.Collections.Generic;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectSurface :
        ISelectDBObject<Surface>
    {
        public FlaggedSurfaceType AllowedTypes
        {
            // A plain property without change notification; the owning control sets it and then
            // calls updateItemsSource to get a new items source.
            get; set;
        } = FlaggedSurfaceType.All;

        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new SurfaceComboBoxItem(ObjectId<Surface>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new SurfaceListBoxItem(ObjectId<Surface>.Null);
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<Surface> element, ObjectId<Surface> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<Surface>> ProvideItemsSource()
        {
            return SurfaceExtensions.GetSurfaceIds(CivilApplication.ActiveDocument, AllowedTypes);
        }
    }
}
