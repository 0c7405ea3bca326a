/*
 * Combo box entry for one feature line style that also exposes the style's name for display.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AutoCAD.Extensions.Civil.UI
{
    public class FeatureLineStyleComboBoxItem : ComboBoxItem<FeatureLineStyle>
    {
        public FeatureLineStyleComboBoxItem(ObjectId<FeatureLineStyle> featureLineStyleId) : base(featureLineStyleId, new SelectedFeatureLineStyle())
        {

        }
        /// <summary>
        /// Read from the SelectedFeatureLineStyle given to the base. It stays empty until that
        /// object's UpdateFromObjectId runs with a non-null id.
        /// </summary>
        public string FeatureLineStyleName { get => ((SelectedFeatureLineStyle)selectedDBObject).FeatureLineStyleName; }
        static FeatureLineStyleComboBoxItem()
        {
            UpdateMetadata(typeof(FeatureLineStyleComboBoxItem));
        }
    }
}
