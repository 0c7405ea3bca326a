/*
 * Base for combo box items that each stand for one database object of type T. The id passed to the
 * constructor goes to an ISelectedDbObject<T> helper, and so does every later change of the
 * ObjectId dependency property. The helper holds the values that derived items show. Derived types
 * call UpdateMetadata from a static constructor so that WPF styles them by their own type.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Windows;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    /// <summary>
    /// Selectable ComboBoxItem for a DbObject
    /// </summary>
    /// <typeparam name="T">DbObject to select</typeparam>
    public abstract class ComboBoxItem<T> : System.Windows.Controls.ComboBoxItem, ISelectDBObjectItem<T> where T : DBObject
    {
        /// <summary>
        /// The default is ObjectId&lt;T&gt;.Null, and WPF calls ObjectIdChanged only when a new
        /// value differs from the stored one.
        /// </summary>
        public static readonly DependencyProperty ObjectIdProperty = DependencyProperty.Register("ObjectId", typeof(ObjectId<T>), typeof(ComboBoxItem<T>), new PropertyMetadata(ObjectId<T>.Null, ObjectIdChanged));
        protected ISelectedDbObject<T> selectedDBObject;

        public ComboBoxItem(ObjectId<T> objectId, ISelectedDbObject<T> selectedDBObject)
        {
            this.selectedDBObject = selectedDBObject;
            // Only the helper gets this id; the ObjectId property keeps its Null default until
            // something sets it.
            UpdateFromObjectId(objectId);
        }

        #region protected static void UpdateMetadata
        protected static void UpdateMetadata(Type type)
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(type));
        }
        #endregion

        #region ObjectId
        public ObjectId<T> ObjectId
        {
            get { return (ObjectId<T>)GetValue(ObjectIdProperty); }
            set { SetValue(ObjectIdProperty, value); }
        }

        static void ObjectIdChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var comboBoxItem = (ComboBoxItem<T>)d;
            comboBoxItem.UpdateFromObjectId((ObjectId<T>)e.NewValue);
        }

        protected void UpdateFromObjectId(ObjectId<T> objectId)
        {
            selectedDBObject.UpdateFromObjectId(objectId);
        }
        #endregion
    }
}
