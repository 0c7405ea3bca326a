/*
 * List box entry for one corridor that hands its object id and a new SelectedCorridor to the
 * generic ListBoxItem base.
 */
using AutoCAD.Extensions.Civil.Properties;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class CorridorListBoxItem : ListBoxItem<Corridor>
    {
        public CorridorListBoxItem(ObjectId<Corridor> corridorId) : base(corridorId, new SelectedCorridor())
        {

        }

        /// <summary>
        /// Runs once, before the type is first used, and passes this type to the base's
        /// UpdateMetadata.
        /// </summary>
        static CorridorListBoxItem()
        {
            UpdateMetadata(typeof(CorridorListBoxItem));
        }
    }
}
