/*
 * Combo box of the working database's text styles, wired through SelectTextStyle; the static
 * constructor makes WPF look up its style by this type.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.PlottingServices;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    public class TextStyleComboBox : ComboBox<TextStyleTableRecord>
    {
        static TextStyleComboBox()
        {
            UpdateMetadata(typeof(TextStyleComboBox));
        }

        public TextStyleComboBox() : base(new SelectTextStyle())
        {
        }
    }
}
