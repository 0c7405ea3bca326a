/*
 * List box of the working database's layers; SelectLayer supplies the ids and a LayerListBoxItem
 * container for each of them.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Controls;
using System.Windows;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public class LayerListBox : ListBox<LayerTableRecord>
    {
        static LayerListBox()
        {
            UpdateMetadata(typeof(LayerListBox));
        }

        public LayerListBox() : base(new SelectLayer())
        {
        }
    }
}
