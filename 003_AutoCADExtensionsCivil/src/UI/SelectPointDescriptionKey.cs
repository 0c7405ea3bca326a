/*
 * Selector for point description key combo and list boxes. It returns the key ids of the working
 * database and creates a matching item container, starting with the null id, for each control
 * type.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using System.Collections.Generic;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectPointDescriptionKey : ISelectDBObject<PointDescriptionKey>
    {
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new PointDescriptionKeyComboBoxItem(ObjectId<PointDescriptionKey>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new PointDescriptionKeyListBoxItem(ObjectId<PointDescriptionKey>.Null);
        }

        /// <summary>
        /// Points the container at its item, since the container was created with the null id.
        /// </summary>
        public void PrepareContainerForItemOverride(ISelectDBObjectItem<PointDescriptionKey> element, ObjectId<PointDescriptionKey> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<PointDescriptionKey>> ProvideItemsSource()
        {
            // Reads HostApplicationServices.WorkingDatabase rather than the active Civil document
            // used by SelectPointGroup and SelectFeatureLineStyle.
            return HostApplicationServices.WorkingDatabase.GetAllPointDescriptionKeyIds();
        }
    }
}
