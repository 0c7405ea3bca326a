/*
 * List box item for one profile id, backed by a new SelectedProfile object that the base
 * ListBoxItem<Profile> receives along with the id.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class ProfileListBoxItem : ListBoxItem<Profile>
    {
        static ProfileListBoxItem()
        {
            UpdateMetadata(typeof(ProfileListBoxItem));
        }

        public ProfileListBoxItem(ObjectId<Profile> profileId) : base(profileId, new SelectedProfile()) { }
    }
}
