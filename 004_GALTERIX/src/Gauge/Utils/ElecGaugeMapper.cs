/*
 * Copies slots 4 and 5 of a GaugeShape's left and right coordinates into the double parameters of
 * the Civil 3D subassembly whose id the shape holds. The writes happen in one transaction on the
 * active document's database.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using GALTERIX.Gauge.Models;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX.Gauge.Utils;

public class ElecGaugeMapper
{
    public static void Map(GaugeShape contorno)
    {
        var doc = Application.DocumentManager.MdiActiveDocument;
        var db = doc.Database;

        // Conectiamos con el objeto de c3d - Subassembly
        var ElecGaugeObjectId = contorno.SubAssemblyId;

        using (var tr = db.TransactionManager.StartTransaction())
        {
            var subassembly = tr.GetObject(ElecGaugeObjectId, OpenMode.ForWrite) as Subassembly;

            // Filter Params double (- x, x , Y,  Y) and order by Display Order
            var paramsDouble = subassembly.ParamsDouble
                .OrderBy(p => ((ParamDouble)p).DisplayOrder)
                .ToArray();
            // Parameters sorted by DisplayOrder are filled in four blocks of numPoints: left slot
            // 4, right slot 4, left slot 5, right slot 5. With 9 points, index 20 receives left
            // slot 5 of point 2. The subassembly needs at least 4 × NumPoints parameters.
            var numPoints = contorno.NumPoints;

            // Mapping X and Y coordinates
            for (var i = 0; i < numPoints; i++)
            {
                ((ParamDouble)paramsDouble[i]).Value = contorno.LeftCoordinates[4, i];
                ((ParamDouble)paramsDouble[i + 2 * numPoints]).Value = contorno.LeftCoordinates[5, i];
                ((ParamDouble)paramsDouble[i + numPoints]).Value = contorno.RightCoordinates[4, i];
                ((ParamDouble)paramsDouble[i + 3 * numPoints]).Value = contorno.RightCoordinates[5, i];
            }

            // Without Commit, disposing the transaction discards the written values.
            tr.Commit();
        }
    }
}
