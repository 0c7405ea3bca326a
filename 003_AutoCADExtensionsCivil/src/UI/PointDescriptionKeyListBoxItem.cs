/*
 * List box entry for one point description key that exposes the key's display name.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointDescriptionKeyListBoxItem : ListBoxItem<PointDescriptionKey>
    {
        public PointDescriptionKeyListBoxItem(ObjectId<PointDescriptionKey> pPointDescriptionKeyId) : base(pPointDescriptionKeyId, new SelectedPointDescriptionKey())
        {

        }
        /// <summary>
        /// Reads the DisplayName stored by the SelectedPointDescriptionKey passed to the base. It
        /// remains empty until a non-null id has been resolved.
        /// </summary>
        public string PointDescriptionKeyName { get => ((SelectedPointDescriptionKey)selectedDBObject).PointDescriptionKeyName; }
        static PointDescriptionKeyListBoxItem()
        {
            UpdateMetadata(typeof(PointDescriptionKeyListBoxItem));
        }
    }
}
