/*
 * Opens the given assembly for write in its own transaction on the active drawing, attaches the
 * two subassemblies in call order, the gauge first and the electric gauge second, and commits. The
 * ids must refer to an existing assembly and existing subassemblies.
 */
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.Civil.DatabaseServices;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX.C3DUtils
{
    public class CreateSubassembly
    {
        public static void Add(ObjectId assemblyId, ObjectId gaugeId, ObjectId elecGaugeId)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Assembly assembly = tr.GetObject(assemblyId, OpenMode.ForWrite) as Assembly;

                assembly.AddSubassembly(gaugeId);
                assembly.AddSubassembly(elecGaugeId);

                tr.Commit();
            }
        }
    }
}
