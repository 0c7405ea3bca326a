/*
 * Layer strategy for the generic list box and combo box. It lists every layer id of the working
 * database, builds empty layer item containers, and fills each one by setting its ObjectId, which
 * makes the item read the layer.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Windows;

namespace AutoCAD.Extensions.UI.Controls
{
    public class SelectLayer : ISelectDBObject<LayerTableRecord>
    {
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            // The container starts as Null; the real id arrives in
            // PrepareContainerForItemOverride.
            return new LayerComboBoxItem(ObjectId<LayerTableRecord>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new LayerListBoxItem(ObjectId<LayerTableRecord>.Null);
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<LayerTableRecord> element, ObjectId<LayerTableRecord> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<LayerTableRecord>> ProvideItemsSource()
        {
            return LayerExtensions.GetAllLayerIds(HostApplicationServices.WorkingDatabase);
        }
    }
}
