/*
 * Combo box over point description keys. SelectPointDescriptionKey, passed to the base, gets the
 * key ids from the working database and creates a PointDescriptionKeyComboBoxItem per entry.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointDescriptionKeyComboBox : ComboBox<PointDescriptionKey>
    {
        public PointDescriptionKeyComboBox() : base(new SelectPointDescriptionKey())
        {

        }
        static PointDescriptionKeyComboBox()
        {
            UpdateMetadata(typeof(PointDescriptionKeyComboBox));
        }
    }
}
