using AutoCAD.Extensions.UI.Controls;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.UI
{
    /// <summary>A window that shows a list box of DBObjects; the selection stays on the list box, the window's content.</summary>
    public class ListWindow<T> : Window where T : DBObject
    {
        public ListWindow(ListBox<T> listBox)
        {
            Content = listBox;
            SizeToContent = SizeToContent.WidthAndHeight;
        }
    }
}
