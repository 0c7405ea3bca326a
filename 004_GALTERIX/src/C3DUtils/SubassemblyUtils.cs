/*
 * Searches the active Civil document's subassemblies by exact, case-sensitive name in one read
 * transaction and stops at the first match. It returns true with that subassembly's id, or false
 * with ObjectId.Null when no name matches, so callers can test the flag and use the id together.
 */
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace GALTERIX.C3DUtils
{
    public class SubassemblyUtils
    {
        public static (bool, ObjectId) HasSub(string name)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;

            ObjectId subId = ObjectId.Null;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                foreach (ObjectId objId in CivilApplication.ActiveDocument.SubassemblyCollection)
                {
                    Subassembly subassembly = tr.GetObject(objId, OpenMode.ForRead) as Subassembly;

                    if (subassembly.Name == name)
                    {
                        subId = objId;
                        break;
                    }
                }
                tr.Commit();
            }

            return (subId != ObjectId.Null, subId);
        }
    }
}
