/*
 * Combo box over feature line styles. The SelectFeatureLineStyle passed to the base supplies the
 * item ids and builds a FeatureLineStyleComboBoxItem container for each one.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices.Styles;
using AutoCAD.Extensions.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class FeatureLineStyleComboBox : ComboBox<FeatureLineStyle>
    {
        public FeatureLineStyleComboBox() : base(new SelectFeatureLineStyle())
        {

        }
        /// <summary>
        /// Passes this type to the base's UpdateMetadata once, before first use.
        /// </summary>
        static FeatureLineStyleComboBox()
        {
            UpdateMetadata(typeof(FeatureLineStyleComboBox));
        }
    }
}
