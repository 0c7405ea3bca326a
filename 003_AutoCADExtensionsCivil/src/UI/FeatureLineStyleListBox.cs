/*
 * List box over feature line styles. Its SelectFeatureLineStyle reads the ids from the active
 * document and creates a FeatureLineStyleListBoxItem for each one.
 */
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.AutoCAD.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class FeatureLineStyleListBox : ListBox<FeatureLineStyle>
    {
        public FeatureLineStyleListBox() : base(new SelectFeatureLineStyle())
        {

        }

        static FeatureLineStyleListBox()
        {
            UpdateMetadata(typeof(FeatureLineStyleListBox));
        }
    }
}
