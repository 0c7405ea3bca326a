/*
 * List box over the active document's point groups. SelectPointGroup fills it and gives it
 * PointGroupListBoxItem containers.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointGroupListBox : ListBox<PointGroup>
    {
        public PointGroupListBox() : base(new SelectPointGroup())
        {

        }

        static PointGroupListBox()
        {
            UpdateMetadata(typeof(PointGroupListBox));
        }
    }
}
