/*
 * Returns the ObjectId of a named subassembly in the active Civil 3D document. When
 * SubassemblyUtils.HasSub reports none, it first imports one from a .pkt file beside the executing
 * assembly.
 */
using System.Reflection;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.ApplicationServices;
using GALTERIX.C3DUtils;

namespace GALTERIX.Gauge.Utils;

public static class GaugeSelector
{
    public static ObjectId GetGauge()
    {
        var pktFile = Path.Combine(
            Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
            "Contorno_9.pkt"
        );

        var civilDoc = CivilApplication.ActiveDocument;

        var (hasSubAssemblie, objectId) = SubassemblyUtils.HasSub("Galibo");

        // A fresh import is placed at the origin, and its id is returned directly.
        return hasSubAssemblie
            ? objectId
            : civilDoc.SubassemblyCollection.ImportSACSubassembly("Galibo", pktFile, new Point3d(0, 0, 0));
    }

    /// <summary>
    /// Same lookup-or-import path as GetGauge, using the name Electrico and Contorno_0.pkt.
    /// </summary>
    public static ObjectId GetElecGauge()
    {
        var pktFile = Path.Combine(
            Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
            "Contorno_0.pkt"
        );

        var civilDoc = CivilApplication.ActiveDocument;
        var (hasSubAssemblie, objectId) = SubassemblyUtils.HasSub("Electrico");

        return hasSubAssemblie
            ? objectId
            : civilDoc.SubassemblyCollection.ImportSACSubassembly("Electrico", pktFile, new Point3d(0, 0, 0));
    }
}
