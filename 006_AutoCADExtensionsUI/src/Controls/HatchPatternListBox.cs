/*
 * List box that takes HatchPatterns.Instance.AllPatterns as its items once WPF raises Initialized;
 * it adds no filtering or item containers of its own.
 */
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Windows.Data;
using System.Windows.Controls;

namespace AutoCAD.Extensions.UI.Controls
{
    public class HatchPatternListBox : ListBox
    {
        public HatchPatternListBox()
        {
            this.Initialized += (s, e) => ((HatchPatternListBox)s).UpdateItemsSource();
        }

        void UpdateItemsSource()
        {
            this.ItemsSource = HatchPatterns.Instance.AllPatterns;
        }
    }
}
