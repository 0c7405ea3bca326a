/*
 * Holds the name of one text style, read when a non-null id is given; a Null id leaves the
 * previous name, which at first is empty.
 */
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public class SelectedTextStyle : ISelectedDbObject<TextStyleTableRecord>
    {
        public string TextStyleName { get; private set; } = string.Empty;

        public void UpdateFromObjectId(ObjectId<TextStyleTableRecord> textStyleId)
        {
            if (!textStyleId.IsNull)
            {
                TransactionHelper.Wrap(ta =>
                {
                    // The opened record is disposed as soon as its name is copied.
                    using (var tsr = textStyleId.GetObject(ta, OpenMode.ForRead))
                    {
                        TextStyleName = tsr.Name;
                    }

                }, false, false);
            }
        }
    }
}
