/*
 * Combo box item for one layer. Its SelectedLayer helper reads the layer whenever the item's id is
 * set, and LayerName and LayerColor pass the helper's values on for binding in the item's style.
 */
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Media;
using System.Windows;
using System.Windows.Controls;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public class LayerComboBoxItem : ComboBoxItem<LayerTableRecord>
    {
        static LayerComboBoxItem()
        {
            UpdateMetadata(typeof(LayerComboBoxItem));
        }

        public LayerComboBoxItem(ObjectId<LayerTableRecord> layerId) : base(layerId, new SelectedLayer())
        {

        }

        public string LayerName
        {
            get
            {
                // This cast holds because the constructor always supplies a SelectedLayer.
                var selectedLayer = (SelectedLayer)selectedDBObject;
                return selectedLayer.LayerName;
            }
        }

        public Color LayerColor
        {
            get
            {
                var selectedLayer = (SelectedLayer)selectedDBObject;
                return selectedLayer.LayerColor;
            }
        }
    }
}
