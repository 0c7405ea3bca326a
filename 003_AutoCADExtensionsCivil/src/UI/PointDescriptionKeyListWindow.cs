/*
 * Window listing point description keys, with a new PointDescriptionKeyListBox as its list.
 */
using AutoCAD.Extensions.UI;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class PointDescriptionKeyListWindow : ListWindow<PointDescriptionKey>
    {
        public PointDescriptionKeyListWindow() : base(new PointDescriptionKeyListBox())
        {

        }
    }
}
