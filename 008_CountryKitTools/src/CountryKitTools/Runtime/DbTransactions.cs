/*
 * Read-only queries that run inside a transaction the caller already holds open: one fetches an
 * entity from an object id, the other tells whether the current space is model space.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System;
using CountryKitTools.Resources;

namespace CountryKitTools.Runtime
{
    public class DbTransactions
    {
        #region Get Data Metods Transactions

        internal static Entity OpenEntity(Document doc, Transaction tr, params ObjectId[] objIds)
        {
            DBObject obj;
            Entity et = null;
            // Only the first id is read; an empty array, an invalid id or a non-entity object all
            // yield null.
            if (objIds.Length > 0 && objIds[0].IsValid)
            {
                obj = objIds[0].GetObject(OpenMode.ForRead);
                if (obj is Entity)
                {
                    et = obj as Entity;
                }
            }
            return et;
        }

        internal static bool CheckModelSpace(Document doc, Transaction tr, params object[] trParameters)
        {
            bool res = false;
            string ms = BlockTableRecord.ModelSpace.ToUpper();
            BlockTableRecord curSpaceBtr = doc.Database.CurrentSpaceId.GetObject(OpenMode.ForRead) as BlockTableRecord;
            string curSpace = curSpaceBtr.Name.ToUpper();

            // Both names are upper-cased first, so the comparison ignores case.
            if (curSpace == ms) res = true;

            return res;
        }

        #endregion
    }
}
