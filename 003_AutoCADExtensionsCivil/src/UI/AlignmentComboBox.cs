/*
 * Provides WPF combo boxes, list boxes and a pick-button combo box whose items are ObjectIds of
 * Civil 3D alignments, taken from GetAllAlignmentsFromActiveDwg. SelectAlignment supplies the item
 * list and empty item containers. Each container pairs an id with a SelectedAlignment, which reads
 * the alignment's name inside a transaction. The controls expose RequiresCorridor and AllowedTypes
 * as dependency properties, copy each change into their SelectAlignment, and reload the items once
 * initialized. AlignmentPicker adds a template button that lets the user pick an alignment in the
 * drawing and selects it.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.Civil.UI
{
    /// <summary>
    /// Holds the filter and creates the containers for AlignmentComboBox and AlignmentListBox. Both
    /// filter properties are read each time ProvideItemsSource runs, so a change takes effect on
    /// the next reload.
    /// </summary>
    public class SelectAlignment : ISelectDBObject<Alignment>
    {
        public FlaggedAlignmentType AllowedTypes { get; set; }

        public bool RequiresCorridor { get; set; }

        #region Implementation of ISelectDBObject<out Alignment>

        /// <summary>
        /// Containers start with a null id; PrepareContainerForItemOverride assigns the real one.
        /// </summary>
        public DependencyObject GetContainerForComboBoxItemOverride() => new AlignmentComboBoxItem(ObjectId<Alignment>.Null);

        public DependencyObject GetContainerForListBoxItemOverride() => new AlignmentListBoxItem(ObjectId<Alignment>.Null);

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<Alignment> element, ObjectId<Alignment> item)
        {
            element.ObjectId = item;
        }

        /// <summary>
        /// Passes both current filter values to GetAllAlignmentsFromActiveDwg on every call, so the
        /// result follows the latest property settings.
        /// </summary>
        public IEnumerable<ObjectId<Alignment>> ProvideItemsSource() =>
            AlignmentExtensions.GetAllAlignmentsFromActiveDwg(RequiresCorridor, AllowedTypes);

        #endregion
    }

    /// <summary>
    /// Per-item state holding the name shown for one alignment id.
    /// </summary>
    public class SelectedAlignment : ISelectedDbObject<Alignment>
    {
        public string AlignmentName { get; private set; } = string.Empty;

        #region Implementation of ISelectedDBObject<in Alignment>

        public void UpdateFromObjectId(ObjectId<Alignment> alignmentId)
        {
            // A null id leaves AlignmentName as it was: empty for a new instance, or the previous
            // alignment's name otherwise.
            if (alignmentId.IsNull == false)
            {
                TransactionHelper.Wrap(ta =>
                {
                    // The opened alignment is disposed when the lambda ends, after its Name has
                    // been copied out.
                    using var alignment = alignmentId.GetObject(ta);
                    AlignmentName = alignment.Name;
                });
            }
        }
        #endregion
    }

    public class AlignmentComboBox : ComboBox<Alignment>
    {
        public static readonly DependencyProperty RequiresCorridorProperty =
            DependencyProperty.Register(nameof(RequiresCorridor), typeof(bool),
                typeof(AlignmentComboBox), new PropertyMetadata(false, requiresCorridorChanged));

        [Category("Common"), Description("Show only Alignments having a Corridor")]
        public bool RequiresCorridor
        {
            get => (bool)GetValue(RequiresCorridorProperty);
            set => SetValue(RequiresCorridorProperty, value);
        }

        /// <summary>
        /// Static WPF callback that forwards to the instance, so the SelectAlignment filter stays
        /// in step with the property.
        /// </summary>
        private static void requiresCorridorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((AlignmentComboBox)d).OnRequiresCorridorChanged((bool)e.NewValue);
        }

        public void OnRequiresCorridorChanged(bool newValue)
        {
            SelectAlignment.RequiresCorridor = newValue;
            // Before initialization, for example while XAML sets attributes, only the filter is
            // stored and no reload is triggered.
            if (IsInitialized)
                updateItemsSource();
        }

        public static readonly DependencyProperty AllowedTypesProperty =
            DependencyProperty.Register(nameof(AllowedTypes), typeof(FlaggedAlignmentType),
                typeof(AlignmentComboBox), new PropertyMetadata(FlaggedAlignmentType.All, allowedTypesChanged));

        public FlaggedAlignmentType AllowedTypes
        {
            get => (FlaggedAlignmentType)GetValue(AllowedTypesProperty);
            set => SetValue(AllowedTypesProperty, value);
        }

        private static void allowedTypesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((AlignmentComboBox)d).OnAllowedTypesChanged((FlaggedAlignmentType)e.NewValue);
        }

        public void OnAllowedTypesChanged(FlaggedAlignmentType newValue)
        {
            SelectAlignment.AllowedTypes = newValue;
            if (IsInitialized)
                updateItemsSource();
        }

        /// <summary>
        /// Casts the base's _selectDBObject. This throws InvalidCastException if the field holds
        /// anything other than a SelectAlignment, such as the one given to the base constructor.
        /// </summary>
        private SelectAlignment SelectAlignment => (SelectAlignment)_selectDBObject;

        #region Static Construktor

        /// <summary>
        /// Calls the base's UpdateMetadata with this concrete type; each subclass below does the
        /// same for its own type.
        /// </summary>
        static AlignmentComboBox()
        {
            UpdateMetadata(typeof(AlignmentComboBox));
        }

        #endregion

        #region Constructor

        /// <summary>
        /// AllowedTypes is seeded from the property's default because WPF does not call
        /// allowedTypesChanged while the value stays at its default. Without this seed, the filter
        /// would keep the enum's zero value instead of All. RequiresCorridor needs no seed, since
        /// both defaults are false.
        /// </summary>
        public AlignmentComboBox() : base(new SelectAlignment
        {
            AllowedTypes = (FlaggedAlignmentType)AllowedTypesProperty.DefaultMetadata.DefaultValue
        })
        {
        }

        #endregion
    }

    public class AlignmentComboBoxItem : ComboBoxItem<Alignment>
    {
        /// <summary>
        /// Reads the name from the SelectedAlignment that the constructor hands to the base.
        /// </summary>
        public string AlignmentName => ((SelectedAlignment)selectedDBObject).AlignmentName;

        public AlignmentComboBoxItem(ObjectId<Alignment> alignmentId)
            : base(alignmentId, new SelectedAlignment())
        {
        }
        
        #region Static Construktor

        static AlignmentComboBoxItem()
        {
            UpdateMetadata(typeof(AlignmentComboBoxItem));
        }

        #endregion

    }

    public class AlignmentPicker : AlignmentComboBox
    {
        /// <summary>
        /// Defaults to a localized resource string and is passed as the prompt to PickAlignment.
        /// </summary>
        public static readonly DependencyProperty PickMessageProperty =
            DependencyProperty.Register(nameof(PickMessage), typeof(string),
                typeof(AlignmentPicker), new PropertyMetadata(Properties.Resources.PickAlignment));

        public string PickMessage
        {
            get => (string)GetValue(PickMessageProperty);
            set => SetValue(PickMessageProperty, value);
        }

        #region Static Construktor

        static AlignmentPicker()
        {
            UpdateMetadata(typeof(AlignmentPicker));
        }

        #endregion

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // A template without Part_PickAlignment yields null, and the control then works as a
            // plain combo box; a part of another type makes the cast throw.
            var button = (Button)GetTemplateChild("Part_PickAlignment");
            if (button != null)
            {
                button.Click += (s, e) =>
                {
                    // The pick applies the same RequiresCorridor and AllowedTypes filters as the
                    // item list. Any status other than OK, such as a cancelled prompt, leaves the
                    // selection unchanged.
                    var alignmentResult = AlignmentExtensions.PickAlignment(PickMessage, RequiresCorridor, AllowedTypes);
                    if (alignmentResult.Status == PromptStatus.OK)
                    {
                        SelectedItem = alignmentResult.PickedEntity;
                    }
                };
            }
        }
    }

    /// <summary>
    /// List-box counterpart of AlignmentComboBox, with the same filter properties, callbacks and
    /// SelectAlignment seeding.
    /// </summary>
    public class AlignmentListBox : ListBox<Alignment>
    {
        public static readonly DependencyProperty RequiresCorridorProperty =
            DependencyProperty.Register(nameof(RequiresCorridor), typeof(bool),
                typeof(AlignmentListBox), new PropertyMetadata(false, requiresCorridorChanged));

        [Category("Common"), Description("Show only Alignments having a Corridor")]
        public bool RequiresCorridor
        {
            get => (bool)GetValue(RequiresCorridorProperty);
            set => SetValue(RequiresCorridorProperty, value);
        }

        private static void requiresCorridorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((AlignmentListBox)d).OnRequiresCorridorChanged((bool)e.NewValue);
        }

        public void OnRequiresCorridorChanged(bool newValue)
        {
            SelectAlignment.RequiresCorridor = newValue;
            if (IsInitialized)
                updateItemsSource();
        }

        public static readonly DependencyProperty AllowedTypesProperty =
            DependencyProperty.Register(nameof(AllowedTypes), typeof(FlaggedAlignmentType),
                typeof(AlignmentListBox), new PropertyMetadata(FlaggedAlignmentType.All, allowedTypesChanged));

        public FlaggedAlignmentType AllowedTypes
        {
            get => (FlaggedAlignmentType)GetValue(AllowedTypesProperty);
            set => SetValue(AllowedTypesProperty, value);
        }

        private static void allowedTypesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((AlignmentListBox)d).OnAllowedTypesChanged((FlaggedAlignmentType)e.NewValue);
        }

        public void OnAllowedTypesChanged(FlaggedAlignmentType newValue)
        {
            SelectAlignment.AllowedTypes = newValue;
            if (IsInitialized)
                updateItemsSource();
        }

        private SelectAlignment SelectAlignment => (SelectAlignment)_selectDBObject;

        #region Static Construktor
        
        static AlignmentListBox()
        {
            UpdateMetadata(typeof(AlignmentListBox));
        }

        #endregion

        #region Constructor

        public AlignmentListBox() : base(new SelectAlignment
        {
            AllowedTypes = (FlaggedAlignmentType)AllowedTypesProperty.DefaultMetadata.DefaultValue
        })
        {
        }

        #endregion
    }

    /// <summary>
    /// Unlike AlignmentComboBoxItem, this class exposes no AlignmentName property; the name stays
    /// inside the SelectedAlignment passed to its base.
    /// </summary>
    public class AlignmentListBoxItem : ListBoxItem<Alignment>
    {
        public AlignmentListBoxItem(ObjectId<Alignment> alignmentId)
            : base(alignmentId, new SelectedAlignment())
        {
        }

        #region Static Construktor

        static AlignmentListBoxItem()
        {
            UpdateMetadata(typeof(AlignmentListBoxItem));
        }

        #endregion
    }
}
