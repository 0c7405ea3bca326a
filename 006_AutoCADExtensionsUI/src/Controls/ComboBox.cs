/*
 * Base WPF combo box that lists database object ids of one type. It fills its items from an
 * ISelectDBObject<T> once the control is initialized, and hands creation and setup of each item
 * container to that same provider. Derived controls register a default style keyed by their own
 * type through UpdateMetadata.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    /// <summary>
    /// Selectable ComboBox for DbObjects
    /// </summary>
    /// <typeparam name="T"> DbObject </typeparam>
    public abstract class ComboBox<T> : System.Windows.Controls.ComboBox
        where T : DBObject
    {
        /// <summary>
        /// Read only when the items source is built on Initialized, so it has to be set before
        /// then; properties set in XAML already are. Changing it later has no effect until
        /// updateItemsSource runs again.
        /// </summary>
        public bool AddNullItem { get; set; }

        protected readonly ISelectDBObject<T> _selectDBObject;

        public ComboBox(ISelectDBObject<T> selectDBObject)
        {
            _selectDBObject = selectDBObject;

            // Items are loaded on Initialized rather than in the constructor, so a value of
            // AddNullItem given in XAML is already applied.
            Initialized += (s, e) =>
            {
                (s as ComboBox<T>).updateItemsSource();
            };
        }

        protected void updateItemsSource()
        {
            // In the designer the provider is never called and the list stays empty.
            if (!DesignerProperties.GetIsInDesignMode(this))
            {
                if (AddNullItem)
                {
                    // Union appends ObjectId<T>.Null as the last entry. Because it is a set union,
                    // it also drops provider ids that compare equal to one another.
                    ItemsSource = _selectDBObject.ProvideItemsSource()
                        .Union(new[] { ObjectId<T>.Null });
                }
                else
                {
                    ItemsSource = _selectDBObject.ProvideItemsSource();
                }
            }
        }

        /// <summary>
        /// Get the container for ComboBoxItems.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return _selectDBObject.GetContainerForComboBoxItemOverride();
        }

        /// <summary>
        /// Prepare the container with the ObjectId as base for the content.
        /// </summary>
        protected override void PrepareContainerForItemOverride(
            DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            // Both casts require the provider's container to implement ISelectDBObjectItem<T> and
            // each item to be an ObjectId<T>. Any other item throws InvalidCastException.
            _selectDBObject.PrepareContainerForItemOverride(
                (ISelectDBObjectItem<T>)element, (ObjectId<T>)item);
        }

        /// <summary>
        /// Lets derived types make WPF look up the default style keyed by their own type instead of
        /// the base ComboBox style.
        /// </summary>
        protected static void UpdateMetadata(Type type)
        {
            DefaultStyleKeyProperty.OverrideMetadata(type,
                new FrameworkPropertyMetadata(type));
        }
    }
}
