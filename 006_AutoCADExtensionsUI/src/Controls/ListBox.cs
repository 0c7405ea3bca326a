/*
 * Generic list box whose items are object ids of T. An ISelectDBObject<T> strategy supplies the
 * ids once WPF raises Initialized, creates each item container and copies the id into it. The
 * strategy is fixed at construction and serves all items.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    public abstract class ListBox<T> : System.Windows.Controls.ListBox where T : DBObject
    {
        protected readonly ISelectDBObject<T> _selectDBObject;

        public ListBox(ISelectDBObject<T> selectDBObject)
        {
            _selectDBObject = selectDBObject;

            Initialized += (s, e) => ((ListBox<T>)s).updateItemsSource();
        }

        protected void updateItemsSource()
        {
            // Skipped in the designer, so that no database is queried there.
            if (!DesignerProperties.GetIsInDesignMode(this))
            {
                ItemsSource = _selectDBObject.ProvideItemsSource();
            }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return _selectDBObject.GetContainerForListBoxItemOverride();
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            // The casts assume the container came from the strategy and the item is an
            // ObjectId<T>; any other item makes the cast throw.
            _selectDBObject.PrepareContainerForItemOverride((ISelectDBObjectItem<T>)element, (ObjectId<T>)item);
        }

        protected static void UpdateMetadata(Type type)
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(type));
        }
    }
}
