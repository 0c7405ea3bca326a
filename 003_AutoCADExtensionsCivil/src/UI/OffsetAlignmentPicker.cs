/*
 * Offset alignment combo box whose template may include a pick button, letting the user choose the
 * offset alignment in the drawing instead of from the list.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.Civil.Properties;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.Civil.UI
{
    public class OffsetAlignmentPicker : OffsetAlignmentComboBox
    {

        public string PickMessage
        {
            get => (string)GetValue(PickMessageProperty);
            set => SetValue(PickMessageProperty, value);
        }

        /// <summary>
        /// Prompt text for the pick, which defaults to the PickOffsetAlignment resource string.
        /// </summary>
        public static readonly DependencyProperty PickMessageProperty =
              DependencyProperty.Register("PickMessage", typeof(string), typeof(OffsetAlignmentPicker), new PropertyMetadata(Properties.Resources.PickOffsetAlignment));


        static OffsetAlignmentPicker()
        {
            OffsetAlignmentComboBox.UpdateMetadata(typeof(OffsetAlignmentPicker));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // If the template has no Button named Part_PickOffsetAlignment, no pick action is
            // wired.
            if (GetTemplateChild("Part_PickOffsetAlignment") is Button pickButton)
            {
                pickButton.Click += (s, e) =>
                {
                    // Uses the current BaseAlignmentId and OnlyDynamicUpdate, the same inputs that
                    // fill the list. Only an OK result changes SelectedItem, so a cancelled pick
                    // leaves the selection as it was.
                    var alignmentResult = BaseAlignmentId.PickOffsetAlignment(PickMessage, OnlyDynamicUpdate);
                    if (alignmentResult.Status is PromptStatus.OK)
                    {
                        SelectedItem = alignmentResult.PickedEntity;
                    }
                };
            }

        }

    }
}
