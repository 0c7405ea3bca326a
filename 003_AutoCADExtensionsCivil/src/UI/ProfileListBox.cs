/*
 * List box counterpart of ProfileComboBox. AlignmentId is copied into the SelectProfile provider
 * held by the base ListBox<Profile>, and updateItemsSource rebuilds the item list when the control
 * is already initialized.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.ComponentModel;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class ProfileListBox : ListBox<Profile>
    {
        public static readonly DependencyProperty AlignmentIdProperty = DependencyProperty.Register("AlignmentId",
            typeof(ObjectId<Alignment>), typeof(ProfileListBox), new PropertyMetadata(ObjectId<Alignment>.Null, alignmentIdChanged));

        static ProfileListBox()
        {
            UpdateMetadata(typeof(ProfileListBox));
        }

        /// <summary>
        /// Unlike the combo box, the provider is created without setting its AlignmentId; it
        /// receives one only when the property changes.
        /// </summary>
        public ProfileListBox() : base(new SelectProfile()) { }

        private SelectProfile SelectProfile => (SelectProfile)_selectDBObject;

        [CategoryAttribute("Common")]
        public ObjectId<Alignment> AlignmentId
        {
            get { return (ObjectId<Alignment>)GetValue(AlignmentIdProperty); }
            set { SetValue(AlignmentIdProperty, value); }
        }

        private static void alignmentIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is ProfileListBox control)
            {
                if (e.NewValue is ObjectId<Alignment> newValue)
                {
                    control.SelectProfile.AlignmentId = newValue;
                    // A change made before initialization only updates the provider; the items are
                    // not rebuilt here.
                    if (control.IsInitialized) { control.updateItemsSource(); }
                }
            }
        }
    }
}
