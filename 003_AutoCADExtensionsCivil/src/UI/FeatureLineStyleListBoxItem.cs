/*
 * List box entry for one feature line style that exposes the style's name through
 * SelectedFeatureLineStyle.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AutoCAD.Extensions.Civil.UI
{
    public class FeatureLineStyleListBoxItem : ListBoxItem<FeatureLineStyle>
    {
        public FeatureLineStyleListBoxItem(ObjectId<FeatureLineStyle> featureLineStyleId) : base(featureLineStyleId, new SelectedFeatureLineStyle())
        {

        }
        /// <summary>
        /// The cast holds because the constructor hands the base a SelectedFeatureLineStyle. The
        /// name stays empty until a non-null id has been resolved.
        /// </summary>
        public string FeatureLineStyleName { get => ((SelectedFeatureLineStyle)selectedDBObject).FeatureLineStyleName; }
        static FeatureLineStyleListBoxItem()
        {
            UpdateMetadata(typeof(FeatureLineStyleListBoxItem));
        }
    }
}
