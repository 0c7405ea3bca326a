/*
 * Combo box listing the profiles of one alignment. The AlignmentId dependency property is
 * forwarded to a SelectProfile object, which the base ComboBox<Profile> holds as its item
 * provider. A change triggers updateItemsSource once the control is initialized.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.ComponentModel;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class ProfileComboBox : ComboBox<Profile>
    {
        public static readonly DependencyProperty AlignmentIdProperty = DependencyProperty.Register("AlignmentId",
            typeof(ObjectId<Alignment>), typeof(ProfileComboBox), new PropertyMetadata(ObjectId<Alignment>.Null, alignmentIdChanged));

        static ProfileComboBox()
        {
            UpdateMetadata(typeof(ProfileComboBox));
        }

        /// <summary>
        /// Seeds the provider with the property's default alignment id (Null), so it starts in step
        /// with AlignmentId before any value is set.
        /// </summary>
        public ProfileComboBox() : base(new SelectProfile() { AlignmentId = (ObjectId<Alignment>)AlignmentIdProperty.DefaultMetadata.DefaultValue }) { }

        private SelectProfile SelectProfile => (SelectProfile)_selectDBObject;

        [CategoryAttribute("Common")]
        public ObjectId<Alignment> AlignmentId
        {
            get { return (ObjectId<Alignment>)GetValue(AlignmentIdProperty); }
            set { SetValue(AlignmentIdProperty, value); }
        }

        private static void alignmentIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is ProfileComboBox control)
            {
                // A new value that is not an ObjectId<Alignment>, such as null, fails the pattern
                // match and leaves the provider unchanged.
                if (e.NewValue is ObjectId<Alignment> newValue)
                {
                    control.SelectProfile.AlignmentId = newValue;
                    // Before initialization, for example while XAML is still setting properties,
                    // only the provider's id is updated and the item refresh is skipped.
                    if (control.IsInitialized) { control.updateItemsSource(); }
                }
            }
        }
    }
}
