/*
 * Text style strategy for the generic selection controls. It lists the working database's text
 * style ids, builds empty TextStyleComboBoxItem containers, and sets each container's ObjectId so
 * that it reads its style.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Windows;

namespace AutoCAD.Extensions.UI.Controls
{
    public class SelectTextStyle : ISelectDBObject<TextStyleTableRecord>
    {
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new TextStyleComboBoxItem(ObjectId<TextStyleTableRecord>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            // Only combo boxes are served; a list box built on this strategy throws as soon as it
            // generates an item container.
            throw new System.NotSupportedException("Text styles provide no list box item.");
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<TextStyleTableRecord> element, ObjectId<TextStyleTableRecord> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<TextStyleTableRecord>> ProvideItemsSource()
        {
            return TextStyleExtensions.GetAllTextStyleIds(HostApplicationServices.WorkingDatabase);
        }
    }
}
