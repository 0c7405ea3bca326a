/*
 * Resolves a feature line style id to the style's name inside a transaction and keeps the result
 * in FeatureLineStyleName for the item controls to display.
 */
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.UI.Controls;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace AutoCAD.Extensions.Civil.UI
{
    public class SelectedFeatureLineStyle : ISelectedDbObject<FeatureLineStyle>
    {
        public string FeatureLineStyleName { get; private set; } = string.Empty;
        public void UpdateFromObjectId(ObjectId<FeatureLineStyle> featureLineStyleId)
        {
            // A null id is ignored, so the name keeps its previous value, or the empty string if
            // it was never set.
            if (!featureLineStyleId.IsNull)
            {
                TransactionHelper.Wrap((ta) =>
                                {
                                    // The using block disposes the opened style as soon as its
                                    // name is copied.
                                    using (var featureLineStyle = featureLineStyleId.GetObject(ta))
                                    {
                                        FeatureLineStyleName = featureLineStyle.Name;
                                    }
                                }, false, false);

            }

        }
    }
}
