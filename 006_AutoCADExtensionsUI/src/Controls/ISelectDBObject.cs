using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;
using System.Windows;
using AutoCAD.Extensions.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public interface ISelectDBObject<T> where T : DBObject
    {
        /// <summary>
        /// The item source for the ComboBox.
        /// </summary>
        IEnumerable<ObjectId<T>> ProvideItemsSource();

        /// <summary>
        /// The container for the ComboBoxItems created during the ComboBox initialization in reference to the selected DbObject type by the
        /// FrameworkPropertyMetadata.defaultStyleKey="{x:Type Item}"
        /// </summary>
        DependencyObject GetContainerForComboBoxItemOverride();

        /// <summary>
        /// The container for the ListBoxItems created during the ListBox initialization in reference to the selected DbObject type by the
        /// FrameworkPropertyMetadata.defaultStyleKey="{x:Type Item}"
        /// </summary>
        DependencyObject GetContainerForListBoxItemOverride();

        /// <summary>
        /// Update the container by setting the ObjectId
        /// </summary>
        void PrepareContainerForItemOverride(ISelectDBObjectItem<T> element, ObjectId<T> item);
    }
}
