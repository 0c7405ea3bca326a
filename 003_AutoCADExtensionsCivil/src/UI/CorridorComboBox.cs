/*
 * Provides WPF combo box, list box and pick-button combo box controls that list the corridors of
 * CivilApplication.ActiveDocument by ObjectId. SelectCorridor supplies the unfiltered item list
 * and empty containers. Each combo box item pairs an id with a SelectedCorridor, which reads the
 * corridor's name inside a transaction. CorridorPicker adds a template button that lets the user
 * pick a corridor in the drawing and selects it.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using AutoCAD.Extensions.EditorInput;

namespace AutoCAD.Extensions.Civil.UI
{
    /// <summary>
    /// Takes no filter, so ProvideItemsSource returns every corridor that GetAllCorridors yields
    /// for the active document.
    /// </summary>
    public class SelectCorridor : ISelectDBObject<Corridor>
    {
        #region Implementation of ISelectDBObject<out Corridor>

        /// <summary>
        /// Containers are created with a null id; PrepareContainerForItemOverride assigns the real
        /// one.
        /// </summary>
        public DependencyObject GetContainerForComboBoxItemOverride() => new CorridorComboBoxItem(ObjectId<Corridor>.Null);

        public DependencyObject GetContainerForListBoxItemOverride() => new CorridorListBoxItem(ObjectId<Corridor>.Null);

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<Corridor> element, ObjectId<Corridor> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<Corridor>> ProvideItemsSource() =>
            CivilApplication.ActiveDocument.GetAllCorridors();

        #endregion
    }

    public class SelectedCorridor : ISelectedDbObject<Corridor>
    {
        public string CorridorName { get; private set; } = string.Empty;

        #region Implementation of ISelectedDBObject<in Corridor>

        public void UpdateFromObjectId(ObjectId<Corridor> corridorId)
        {
            // A null id leaves CorridorName untouched. Otherwise the corridor is disposed once its
            // Name has been copied.
            if (corridorId.IsNull == false)
            {
                TransactionHelper.Wrap(ta =>
                {
                    using var corridor = corridorId.GetObject(ta);
                    CorridorName = corridor.Name;
                });
            }
        }
        #endregion
    }

    public class CorridorComboBox : ComboBox<Corridor>
    {
        #region Static Construktor

        static CorridorComboBox()
        {
            UpdateMetadata(typeof(CorridorComboBox));
        }

        #endregion

        #region Constructor

        /// <summary>
        /// There is no filter state, so unlike AlignmentComboBox nothing needs seeding from
        /// property defaults.
        /// </summary>
        public CorridorComboBox() : base(new SelectCorridor())
        {
        }

        #endregion
    }

    public class CorridorComboBoxItem : ComboBoxItem<Corridor>
    {
        /// <summary>
        /// The cast relies on the constructor handing the base a SelectedCorridor.
        /// </summary>
        public string CorridorName => ((SelectedCorridor)selectedDBObject).CorridorName;

        public CorridorComboBoxItem(ObjectId<Corridor> corridorId)
            : base(corridorId, new SelectedCorridor())
        {
        }

        #region Static Construktor

        static CorridorComboBoxItem()
        {
            UpdateMetadata(typeof(CorridorComboBoxItem));
        }

        #endregion
    }

    public class CorridorPicker : CorridorComboBox
    {
        /// <summary>
        /// Defaults to an empty prompt, unlike AlignmentPicker, which takes its default from
        /// resources.
        /// </summary>
        public static readonly DependencyProperty PickMessageProperty =
            DependencyProperty.Register(nameof(PickMessage), typeof(string),
                typeof(CorridorPicker), new PropertyMetadata(string.Empty));

        public string PickMessage
        {
            get => (string)GetValue(PickMessageProperty);
            set => SetValue(PickMessageProperty, value);
        }

        #region Static Construktor

        static CorridorPicker()
        {
            UpdateMetadata(typeof(CorridorPicker));
        }

        #endregion

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // A missing part leaves the control a plain combo box; a part that is not a Button
            // makes the cast throw.
            var button = (Button)GetTemplateChild("Part_PickCorridor");
            if (button != null)
            {
                button.Click += (s, e) =>
                {
                    // Only an OK result changes SelectedItem; a cancelled or failed pick keeps the
                    // current selection.
                    var corridorResult = CorridorExtensions.PickCorridor(PickMessage);
                    if (corridorResult.Status == PromptStatus.OK)
                    {
                        SelectedItem = corridorResult.PickedEntity;
                    }
                };
            }
        }
    }

    /// <summary>
    /// List-box counterpart of CorridorComboBox, built on the same SelectCorridor.
    /// </summary>
    public class CorridorListBox : ListBox<Corridor>
    {
        #region Static Construktor

        static CorridorListBox()
        {
            UpdateMetadata(typeof(CorridorListBox));
        }

        #endregion

        #region Constructor

        public CorridorListBox() : base(new SelectCorridor())
        {
        }

        #endregion
    }
}
