/*
 * Writes left and right point lists into the double parameters of the subassembly referenced by a
 * GaugeShape. Each list is first padded to the nine points per side that the subassembly takes.
 * The writes happen in a single transaction on the active document.
 */
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using GALTERIX.Gauge.Common;
using GALTERIX.Gauge.Models;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX.Gauge.Utils;

public class GaugeMapper
{
    public static void Map(GaugeShape contorno, List<gPoint> leftPoints, List<gPoint> rightPoints)
    {
        var doc = Application.DocumentManager.MdiActiveDocument;
        var db = doc.Database;


        // Conectiamos con el objeto de c3d - Subassembly
        var gaugeObjectId = contorno.SubAssemblyId;

        using (var tr = db.TransactionManager.StartTransaction())
        {
            var subassembly = tr.GetObject(gaugeObjectId, OpenMode.ForWrite) as Subassembly;

            // Filter Params double (Hleft, Hright, Bleft, Bright) and order by Display Order
            var paramsDouble = subassembly.ParamsDouble
                .OrderBy(p => ((ParamDouble)p).DisplayOrder)
                .ToArray();

            var numPointsLeft = leftPoints.Count; // Gauge Values
            var numPointsRight = rightPoints.Count; // Gauge Values
            // After sorting by DisplayOrder, indices 0–8 get left X, 9–17 right X, 18–26 left Y
            // and 27–35 right Y. Points past the ninth are not written.
            var numPoints = 9; // Subassembly Values

            // Padding appends copies of the last point to the caller's own list, so the list stays
            // longer after the call. Six left points gain three copies of the sixth. An empty list
            // throws ArgumentOutOfRangeException here.
            if (numPointsLeft < numPoints)
            {
                // Fill in with the last values
                for (var i = leftPoints.Count; i < numPoints; i++)
                {
                    leftPoints.Add(leftPoints[leftPoints.Count - 1]);
                }
            }

            if (numPointsRight < numPoints)
            {
                // Fill in with the last values
                for (var i = rightPoints.Count; i < numPoints; i++)
                {
                    rightPoints.Add(rightPoints[rightPoints.Count - 1]);
                }
            }


            // Mapping X and Y coordinates
            for (var i = 0; i < numPoints; i++)
            {
                ((ParamDouble)paramsDouble[i]).Value = leftPoints[i].X;
                ((ParamDouble)paramsDouble[i + numPoints]).Value = rightPoints[i].X;
                ((ParamDouble)paramsDouble[i + 2 * numPoints]).Value = leftPoints[i].Y;
                ((ParamDouble)paramsDouble[i + 3 * numPoints]).Value = rightPoints[i].Y;
            }


            // Committing keeps the new parameter values; an uncommitted transaction would drop
            // them on disposal.
            tr.Commit();
        }
    }
}
