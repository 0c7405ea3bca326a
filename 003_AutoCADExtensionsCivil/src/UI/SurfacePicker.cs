/*
 * Surface combo box with a pick button. If the template has a Button named Part_PickSurface, a
 * click prompts the user to pick a surface in the drawing, limited to the same AllowedTypes as the
 * list. A successful pick becomes the SelectedItem.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SurfacePicker : SurfaceComboBox
    {
        static SurfacePicker()
        {
            UpdateMetadata(typeof(SurfacePicker));
        }

        /// <summary>
        /// Unlike ProfilePicker, the default prompt comes from the project resources.
        /// </summary>
        public static readonly DependencyProperty PickMessageProperty =
            DependencyProperty.Register(
                "PickMessage",
                typeof(string),
                typeof(SurfacePicker),
                new PropertyMetadata(Properties.Resources.PickSurface));

        public string PickMessage
        {
            get { return (string)GetValue(PickMessageProperty); }
            set { SetValue(PickMessageProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // Without that template part, the pattern match fails and no pick handler is attached.
            if (GetTemplateChild("Part_PickSurface") is Button pickButton)
            {
                pickButton.Click += (s, e) =>
                {
                    var surfaceResult = SurfaceExtensions.PickSurface(PickMessage, AllowedTypes);
                    // Cancelling the prompt, or any other status that is not OK, keeps the current
                    // selection.
                    if (surfaceResult.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK)
                    {
                        SelectedItem = surfaceResult.PickedEntity;
                    }
                };
            }
        }
    }
}
