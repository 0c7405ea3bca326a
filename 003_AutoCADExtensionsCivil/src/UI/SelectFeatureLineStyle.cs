/*
 * Selector that feeds feature line style combo and list boxes. It lists the style ids of the
 * active Civil document and creates the matching item container for each control type.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices.Styles;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectFeatureLineStyle : ISelectDBObject<FeatureLineStyle>
    {
        /// <summary>
        /// Containers start with the null id; PrepareContainerForItemOverride later sets the real
        /// one.
        /// </summary>
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new FeatureLineStyleComboBoxItem(ObjectId<FeatureLineStyle>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new FeatureLineStyleListBoxItem(ObjectId<FeatureLineStyle>.Null);
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<FeatureLineStyle> element, ObjectId<FeatureLineStyle> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<FeatureLineStyle>> ProvideItemsSource()
        {
            // Select is deferred, so the style collection is read each time the sequence is
            // enumerated, not when this method returns.
            return CivilApplication.ActiveDocument.Styles.FeatureLineStyles.Select(flsId => new ObjectId<FeatureLineStyle>(flsId));
        }
    }
}
