/*
 * Combo box of the offset alignments that belong to one base alignment. Two dependency properties,
 * BaseAlignmentId and OnlyDynamicUpdate, are copied by their change callbacks into the
 * SelectOffsetAlignment passed to the base, which builds the item list from them. Once the control
 * is initialized, each change rebuilds the items at once.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class OffsetAlignmentComboBox : ComboBox<Alignment>
    {
        /// <summary>
        /// Defaults to the null id. WPF runs the change callback only when a different value is
        /// set, never for the default itself.
        /// </summary>
        public static readonly DependencyProperty BaseAlignmentIdProperty
            = DependencyProperty.Register("BaseAlignmentId", typeof(ObjectId<Alignment>), typeof(OffsetAlignmentComboBox),
                new PropertyMetadata(ObjectId<Alignment>.Null, BaseAlignmentIdChanged));


        public ObjectId<Alignment> BaseAlignmentId
        {
            get => (ObjectId<Alignment>)GetValue(BaseAlignmentIdProperty);
            set => SetValue(BaseAlignmentIdProperty, value);
        }

        /// <summary>
        /// The selector is updated even before initialization. The items are rebuilt only once
        /// IsInitialized is true, so a value set earlier only reaches the selector here.
        /// </summary>
        private static void BaseAlignmentIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is OffsetAlignmentComboBox comboBox)
            {
                if (e.NewValue is ObjectId<Alignment> baseAlignmentId)
                {
                    comboBox.SelectOffsetAlignment.BaseAlignmentId = baseAlignmentId;
                    if (comboBox.IsInitialized)
                    {
                        comboBox.updateItemsSource();
                    }

                }
            }
        }

        public bool OnlyDynamicUpdate
        {
            get => (bool)GetValue(OnlyDynamicUpdateProperty);
            set => SetValue(OnlyDynamicUpdateProperty, value);
        }

        public static readonly DependencyProperty OnlyDynamicUpdateProperty
            = DependencyProperty.Register("OnlyDynamicUpdate", typeof(bool), typeof(OffsetAlignmentComboBox),
                new PropertyMetadata(OnlyDynamicUpdateChanged));
        /// <summary>
        /// Follows the same pattern as BaseAlignmentIdChanged: it forwards the flag to the
        /// selector, then refreshes the items if the control is already initialized.
        /// </summary>
        private static void OnlyDynamicUpdateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is OffsetAlignmentComboBox comboBox)
            {
                if (e.NewValue is bool onlyDynamicUpdate)
                {
                    comboBox.SelectOffsetAlignment.OnlyDynamicUpdate = onlyDynamicUpdate;
                    if (comboBox.IsInitialized)
                    {
                        comboBox.updateItemsSource();
                    }

                }
            }
        }


        /// <summary>
        /// Typed view of the selector held by the base. The cast holds because the constructor
        /// passes a SelectOffsetAlignment.
        /// </summary>
        private SelectOffsetAlignment SelectOffsetAlignment { get => (SelectOffsetAlignment)_selectDBObject; }
        public OffsetAlignmentComboBox() : base(new SelectOffsetAlignment())
        {

        }
        static OffsetAlignmentComboBox()
        {
            UpdateMetadata(typeof(OffsetAlignmentComboBox));
        }
    }
}
