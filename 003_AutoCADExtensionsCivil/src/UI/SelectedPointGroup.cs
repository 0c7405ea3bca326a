/*
 * Resolves a point group id to its name within a transaction and stores it in PointGroupName for
 * display.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectedPointGroup : ISelectedDbObject<PointGroup>
    {
        public string PointGroupName { get; private set; } = string.Empty;

        public void UpdateFromObjectId(ObjectId<PointGroup> pointGroupId)
        {
            // A null id leaves PointGroupName unchanged, and it starts as the empty string.
            if (!pointGroupId.IsNull)
            {
                TransactionHelper.Wrap((ta) =>
                {
                    using (var pointGroup = pointGroupId.GetObject(ta))
                    {
                        PointGroupName = pointGroup.Name;
                    }
                }, false, false);

            }

        }

    }
}
