/*
 * Layer variant of ListWindow<T>, built around a new LayerListBox that is passed to the base
 * constructor.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.UI.Controls
{
    public class LayerListWindow : ListWindow<LayerTableRecord>
    {
        public LayerListWindow() : base( new LayerListBox())
        {

        }
    }
}
