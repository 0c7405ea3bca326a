/*
 * Combo box of the working database's layers, wired through SelectLayer; CreateEnteredLayer turns
 * the typed text into a new layer and selects it.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    public class LayerComboBox : ComboBox<LayerTableRecord>
    {
        static LayerComboBox()
        {
            UpdateMetadata(typeof(LayerComboBox));
        }

        public LayerComboBox() : base(new SelectLayer())
        {
        }

        public ObjectId<LayerTableRecord> CreateEnteredLayer()
        {
            var objectId = LayerExtensions.CreateLayer(HostApplicationServices.WorkingDatabase, Text);
            // The items are reloaded so that the new id is in the list before it is selected.
            updateItemsSource();
            SelectedItem = objectId;
            return objectId;
        }
    }
}
