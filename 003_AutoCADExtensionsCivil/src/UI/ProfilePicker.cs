/*
 * Profile combo box with a pick button. When the template supplies a Button named
 * Part_PickProfile, clicking it prompts the user to pick a profile of the current AlignmentId in
 * the drawing. On success, the picked profile becomes the selected item.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.Civil.UI
{
    public class ProfilePicker : ProfileComboBox
    {
        public static readonly DependencyProperty PickMessageProperty = DependencyProperty.Register("PickMessage",
            typeof(string), typeof(ProfilePicker), new PropertyMetadata(string.Empty));

        static ProfilePicker()
        {
            UpdateMetadata(typeof(ProfilePicker));
        }

        [CategoryAttribute("Common")]
        public string PickMessage
        {
            get { return (string)GetValue(PickMessageProperty); }
            set { SetValue(PickMessageProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // If the template has no such button, the pattern match fails and picking is simply
            // unavailable, with no error raised.
            if (GetTemplateChild("Part_PickProfile") is Button pickButton)
            {
                pickButton.Click += (s, e) =>
                {
                    var profileResult = AlignmentId.PickProfile(PickMessage);
                    // Any status other than OK, such as a cancelled prompt, keeps the current
                    // selection.
                    if (profileResult.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        SelectedItem = profileResult.PickedEntity;
                    }
                };
            }
        }
    }
}
