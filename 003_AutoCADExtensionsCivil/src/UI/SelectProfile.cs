/*
 * Selector for profile combo and list boxes whose item set is scoped by AlignmentId. Containers
 * start with the null id and get their real id in PrepareContainerForItemOverride.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectProfile : ISelectDBObject<Profile>
    {
        /// <summary>
        /// Optional scope. When it is left null, the active document's GetAllProfiles result is
        /// offered instead.
        /// </summary>
        public ObjectId<Alignment> AlignmentId { get; set; }

        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new ProfileComboBoxItem(ObjectId<Profile>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            return new ProfileListBoxItem(ObjectId<Profile>.Null);
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<Profile> element, ObjectId<Profile> item)
        {
            element.ObjectId = item;
        }

        public System.Collections.Generic.IEnumerable<ObjectId<Profile>> ProvideItemsSource()
        {
            // A set alignment takes priority: its GetProfiles result is returned and the
            // document-wide list is not consulted.
            if (!AlignmentId.IsNull)
            {
                return AlignmentId.GetProfiles();
            }
            return CivilApplication.ActiveDocument.GetAllProfiles();
        }
    }
}
