/*
 * List box entry for one point group that exposes the group's name.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointGroupListBoxItem : ListBoxItem<PointGroup>
    {
        public PointGroupListBoxItem(ObjectId<PointGroup> pointGroupId) : base(pointGroupId, new SelectedPointGroup())
        {

        }
        /// <summary>
        /// Read from the SelectedPointGroup handed to the base. It stays empty until a non-null
        /// group id has been resolved.
        /// </summary>
        public string PointGroupName { get => ((SelectedPointGroup)selectedDBObject).PointGroupName; }
        static PointGroupListBoxItem()
        {
            UpdateMetadata(typeof(PointGroupListBoxItem));
        }
    }
}
