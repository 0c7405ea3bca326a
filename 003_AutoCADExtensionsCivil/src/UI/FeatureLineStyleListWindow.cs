/*
 * Window that lists feature line styles, using a new FeatureLineStyleListBox as the list it shows.
 */
using AutoCAD.Extensions.UI;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AutoCAD.Extensions.Civil.UI
{
    public class FeatureLineStyleListWindow : ListWindow<FeatureLineStyle>
    {
        public FeatureLineStyleListWindow() : base(new FeatureLineStyleListBox())
        {

        }
    }
}
