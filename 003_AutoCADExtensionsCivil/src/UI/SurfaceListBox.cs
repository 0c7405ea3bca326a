/*
 * List box of the drawing's surfaces, mirroring SurfaceComboBox. AllowedTypes is pushed into the
 * SelectSurface provider held by the base ListBox<Surface>, and updateItemsSource rebuilds the
 * list when the control is already initialized.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SurfaceListBox : ListBox<Surface>
    {
        static SurfaceListBox()
        {
            UpdateMetadata(typeof(SurfaceListBox));
        }

        public SurfaceListBox() : base(new SelectSurface()) { }

        private SelectSurface SelectSurface => (SelectSurface)_selectDBObject;

        /// <summary>
        /// The default of all types matches SelectSurface's own default, so provider and property
        /// agree before any change.
        /// </summary>
        public static readonly DependencyProperty AllowedTypesProperty =
            DependencyProperty.Register("AllowedTypes",
                typeof(FlaggedSurfaceType),
                typeof(SurfaceListBox),
                new PropertyMetadata(FlaggedSurfaceType.All, AllowedTypesChanged));

        public FlaggedSurfaceType AllowedTypes
        {
            get { return (FlaggedSurfaceType)GetValue(AllowedTypesProperty); }
            set { SetValue(AllowedTypesProperty, value); }
        }

        private static void AllowedTypesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((SurfaceListBox)d).OnAllowedTypesChanged((FlaggedSurfaceType)e.NewValue);
        }

        public void OnAllowedTypesChanged(FlaggedSurfaceType newValue)
        {
            SelectSurface.AllowedTypes = newValue;
            // A change made before initialization only updates the filter; the items are not
            // rebuilt here.
            if (IsInitialized) { updateItemsSource(); }
        }
    }
}
