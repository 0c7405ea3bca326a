/*
 * List box over point description keys. Its SelectPointDescriptionKey fetches the key ids from the
 * working database and creates a PointDescriptionKeyListBoxItem for each one.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using System.Windows;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointDescriptionKeyListBox : ListBox<PointDescriptionKey>
    {
        public PointDescriptionKeyListBox() : base(new SelectPointDescriptionKey())
        {

        }

        static PointDescriptionKeyListBox()
        {
            UpdateMetadata(typeof(PointDescriptionKeyListBox));
        }
    }
}
