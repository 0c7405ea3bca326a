using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    /// <summary>
    /// Selectable ComboBox for DbObjects
    /// </summary>
    /// <typeparam name="T"> DbObject </typeparam>
    public abstract class ComboBox<T> : System.Windows.Controls.ComboBox where T : DBObject
    {
        protected readonly ISelectDBObject<T> _selectDBObject;

        public ComboBox(ISelectDBObject<T> style)
        {
            _selectDBObject = style;
            Initialized += (s, e) => updateItemsSource();
        }

        protected void updateItemsSource()
        {
            if (!DesignerProperties.GetIsInDesignMode(this))
            {
                ItemsSource = _selectDBObject.ProvideItemsSource();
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
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            _selectDBObject.PrepareContainerForItemOverride((ISelectDBObjectItem<T>)element, (ObjectId<T>)item);
        }

        protected static void UpdateMetadata(System.Type type)
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(type));
        }
    }
}
