/*
 * Selector for point group combo and list boxes. It lists the point group ids of the active Civil
 * document and makes the matching item container, which starts with the null id.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectPointGroup : ISelectDBObject<PointGroup>
    {
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new PointGroupComboBoxItem(ObjectId<PointGroup>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new PointGroupListBoxItem(ObjectId<PointGroup>.Null);
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<PointGroup> element, ObjectId<PointGroup> item)
        {
            // Gives the container its real id.
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<PointGroup>> ProvideItemsSource()
        {
            // Each raw id is wrapped as an ObjectId<PointGroup>. Select is deferred, so the
            // collection is read only when the list enumerates it.
            return CivilApplication.ActiveDocument.PointGroups.Select(pgId => new ObjectId<PointGroup>(pgId));
        }
    }
}
