/*
 * Combo box entry for one point group that exposes the group's name.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointGroupComboBoxItem : ComboBoxItem<PointGroup>
    {
        public PointGroupComboBoxItem(ObjectId<PointGroup> pointgroupId) : base(pointgroupId, new SelectedPointGroup())
        {

        }
        /// <summary>
        /// Taken from the SelectedPointGroup passed to the base. It stays empty until a non-null
        /// group id is resolved.
        /// </summary>
        public string PointGroupName { get => ((SelectedPointGroup)selectedDBObject).PointGroupName; }
        static PointGroupComboBoxItem()
        {
            UpdateMetadata(typeof(PointGroupComboBoxItem));
        }
    }
}
