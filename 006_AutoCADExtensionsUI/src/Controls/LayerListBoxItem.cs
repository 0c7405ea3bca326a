/*
 * List box item for one layer. A SelectedLayer helper reads the layer whenever the item's id is
 * set, and the two properties expose its name and colour for binding.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

using System.Windows.Media;

namespace AutoCAD.Extensions.UI.Controls
{
    public class LayerListBoxItem : ListBoxItem<LayerTableRecord>
    {
        static LayerListBoxItem()
        {
            UpdateMetadata(typeof(LayerListBoxItem));
        }

        public LayerListBoxItem(ObjectId<LayerTableRecord> layerId) : base(layerId, new SelectedLayer())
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
