/*
 * Selector that lists the offset alignments attached to a base alignment. OffsetAlignmentComboBox
 * sets BaseAlignmentId and OnlyDynamicUpdate on it before the items are rebuilt.
 */
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectOffsetAlignment : ISelectDBObject<Alignment>
    {

        public ObjectId<Alignment> BaseAlignmentId { get; set; }
        public bool OnlyDynamicUpdate { get; set; }
        public DependencyObject GetContainerForComboBoxItemOverride()
        {
            return new AlignmentComboBoxItem(ObjectId<Alignment>.Null);
        }

        public DependencyObject GetContainerForListBoxItemOverride()
        {
            // Only combo boxes are served; asking for a list box container throws
            // NotSupportedException.
            throw new System.NotSupportedException();
        }

        public void PrepareContainerForItemOverride(ISelectDBObjectItem<Alignment> element, ObjectId<Alignment> item)
        {
            element.ObjectId = item;
        }

        public IEnumerable<ObjectId<Alignment>> ProvideItemsSource()
        {
            // With no base alignment there is nothing to look up, so an empty sequence is returned
            // without querying.
            if (!BaseAlignmentId.IsNull)
            {
                return BaseAlignmentId.GetChildOffsetAlignmentIds(OnlyDynamicUpdate);
            }
            return Enumerable.Empty<ObjectId<Alignment>>();
        }
    }
}
