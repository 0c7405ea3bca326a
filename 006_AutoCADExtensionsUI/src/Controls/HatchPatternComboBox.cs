/*
 * Combo box that takes HatchPatterns.Instance.AllPatterns as its items once WPF raises
 * Initialized; it adds no filtering or item containers of its own.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Windows.Data;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    public class HatchPatternComboBox : ComboBox
    {
        public HatchPatternComboBox()
        {
            this.Initialized += (s, e) => ((HatchPatternComboBox)s).UpdateItemsSource();
        }

        void UpdateItemsSource()
        {
            this.ItemsSource = HatchPatterns.Instance.AllPatterns;
        }
    }
}
