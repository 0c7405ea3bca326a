/*
 * Combo box item for one profile id; it hands the base a new SelectedProfile and exposes that
 * object's ProfileName for display.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    

    public class ProfileComboBoxItem : ComboBoxItem<Profile>
    {
        static ProfileComboBoxItem()
        {
            UpdateMetadata(typeof(ProfileComboBoxItem));
        }

        public string ProfileName => ((SelectedProfile)selectedDBObject).ProfileName;

        public ProfileComboBoxItem(ObjectId<Profile> profileId) : base(profileId, new SelectedProfile()) { }
    }
}
