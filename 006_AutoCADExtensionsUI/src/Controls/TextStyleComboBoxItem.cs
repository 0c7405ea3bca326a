/*
 * Combo box item for one text style. A SelectedTextStyle helper reads the style whenever the
 * item's id changes, and TextStyleName passes the helper's name on for display.
 */
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows;
using System.Windows.Controls;
using Autodesk.AutoCAD.PlottingServices;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public class TextStyleComboBoxItem : ComboBoxItem<TextStyleTableRecord>
    {
        static TextStyleComboBoxItem()
        {
            UpdateMetadata(typeof(TextStyleComboBoxItem));
        }

        public TextStyleComboBoxItem(ObjectId<TextStyleTableRecord> textStyleId) : base(textStyleId, new SelectedTextStyle())
        {

        }

        #region public string TextStyleName
        public string TextStyleName
        {
            get
            {
                // This cast holds because the constructor always passes a SelectedTextStyle.
                var selectedTextStyle = (SelectedTextStyle)selectedDBObject;
                return selectedTextStyle.TextStyleName;
            }
        }
        #endregion

    }
}
