/*
 * Resolves a point description key id to its DisplayName inside a transaction and keeps it in
 * PointDescriptionKeyName.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectedPointDescriptionKey : ISelectedDbObject<PointDescriptionKey>
    {
        public string PointDescriptionKeyName { get; private set; } = string.Empty;

        public void UpdateFromObjectId(ObjectId<PointDescriptionKey> pointDescriptionKeyId)
        {
            // Null ids are skipped, which leaves the last stored name in place (initially empty).
            if (!pointDescriptionKeyId.IsNull)
            {
                TransactionHelper.Wrap((ta) =>
                {
                    using (var pointDescriptionKey = pointDescriptionKeyId.GetObject(ta))
                    {
                        // Uses DisplayName here, not Name as the point group and profile readers
                        // do.
                        PointDescriptionKeyName = pointDescriptionKey.DisplayName;
                    }
                }, false, false);

            }

        }

    }
}
