/*
 * Combo box over the point groups of the active Civil document. SelectPointGroup supplies both the
 * ids and the PointGroupComboBoxItem containers.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointGroupComboBox : ComboBox<PointGroup>
    {
        public PointGroupComboBox() : base(new SelectPointGroup())
        {

        }
        static PointGroupComboBox()
        {
            UpdateMetadata(typeof(PointGroupComboBox));
        }
    }
}
