/*
 * Combo box entry for one point description key that exposes the key's display name.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointDescriptionKeyComboBoxItem : ComboBoxItem<PointDescriptionKey>
    {
        public PointDescriptionKeyComboBoxItem(ObjectId<PointDescriptionKey> pPointDescriptionKeyId) : base(pPointDescriptionKeyId, new SelectedPointDescriptionKey())
        {

        }
        /// <summary>
        /// Comes from the SelectedPointDescriptionKey given to the base, which stores the key's
        /// DisplayName. It is empty until a non-null id is resolved.
        /// </summary>
        public string PointDescriptionKeyName { get => ((SelectedPointDescriptionKey)selectedDBObject).PointDescriptionKeyName; }
        static PointDescriptionKeyComboBoxItem()
        {
            UpdateMetadata(typeof(PointDescriptionKeyComboBoxItem));
        }
    }
}
