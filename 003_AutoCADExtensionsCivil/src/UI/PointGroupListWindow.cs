/*
 * Window that lists point groups through a new PointGroupListBox.
 */
using AutoCAD.Extensions.UI;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointGroupListWindow : ListWindow<PointGroup>
    {
        public PointGroupListWindow() : base(new PointGroupListBox())
        {

        }
    }
}
