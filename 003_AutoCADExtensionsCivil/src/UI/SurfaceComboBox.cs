/*
 * Combo box of the drawing's surfaces, using a SelectSurface object as the base's item provider.
 * The AllowedTypes dependency property, which defaults to all types, is forwarded to that provider
 * on each change. The item list is rebuilt when the control is already initialized.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SurfaceComboBox : ComboBox<Surface>
    {
        static SurfaceComboBox()
        {
            UpdateMetadata(typeof(SurfaceComboBox));
        }

        public SurfaceComboBox() : base(new SelectSurface()) { }

        private SelectSurface SelectSurface => (SelectSurface)_selectDBObject;

        public static readonly DependencyProperty AllowedTypesProperty = DependencyProperty.Register("AllowedTypes",
            typeof(FlaggedSurfaceType), typeof(SurfaceComboBox), new PropertyMetadata(FlaggedSurfaceType.All, AllowedTypesChanged));

        public FlaggedSurfaceType AllowedTypes
        {
            get { return (FlaggedSurfaceType)GetValue(AllowedTypesProperty); }
            set { SetValue(AllowedTypesProperty, value); }
        }

        private static void AllowedTypesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((SurfaceComboBox)d).OnAllowedTypesChanged((FlaggedSurfaceType)e.NewValue);
        }

        /// <summary>
        /// Called from the property callback with the new flags; calling it directly updates the
        /// provider without changing the AllowedTypes property value.
        /// </summary>
        public void OnAllowedTypesChanged(FlaggedSurfaceType newValue)
        {
            SelectSurface.AllowedTypes = newValue;
            // Before initialization, only the provider's filter changes and no refresh happens.
            if (IsInitialized) { updateItemsSource(); }
        }
    }
}
