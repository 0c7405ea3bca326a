/*
 * Looks up a layer by name and returns its id, creating the layer with the given colour only when
 * the name is not yet in the layer table.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace CountryKitTools.Runtime
{
    public class LayerTransactions
    {
        #region Set Data Methods

        public static ObjectId CreateLayerTransaction(Document currentDoc, Transaction tr,
                                                    params object[] data)
        {
            // Arguments come by position: the layer name, then its Color.
            string layerName = (string)data[0];
            Autodesk.AutoCAD.Colors.Color layerColor = (Autodesk.AutoCAD.Colors.Color)data[1];
            ObjectId layerId;
            LayerTable layerTable = currentDoc.Database.LayerTableId.
                                            GetObject(OpenMode.ForRead) as LayerTable;
            LayerTableRecord layerRecord = null;

            // An existing layer is returned as found; its colour is not changed to the requested
            // one.
            if (layerTable.Has(layerName))
            {
                layerId = layerTable[layerName];
                layerRecord = layerId.GetObject(OpenMode.ForRead) as LayerTableRecord;
            }
            else
            {
                // The table was opened for read and is upgraded to write only when a record must
                // be added.
                layerTable.UpgradeOpen();
                layerRecord = new LayerTableRecord();
                layerRecord.Name = layerName;
                layerRecord.Color = layerColor;
                layerId = layerTable.Add(layerRecord);
                tr.AddNewlyCreatedDBObject(layerRecord, true);
            }
            return layerId;
        }

        #endregion
    }
}
