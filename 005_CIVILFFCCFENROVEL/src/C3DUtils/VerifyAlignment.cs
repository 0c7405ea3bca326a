/*
 * Reports whether an alignment in the active drawing is of the Rail type. The alignment is opened
 * read-only in a transaction that is committed before the answer is returned.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.Civil.DatabaseServices;



namespace CIVIL_FFCC_FENROVEL.C3DUtils
{
   public class VerifyAlignment
   {
        public static bool IsRail(ObjectId alignId)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            bool isRail = false;
   
            using (Transaction tr = db.TransactionManager.StartTransaction()) 
            {
                    // If alignId is not an alignment, the as cast yields null and reading
                    // AlignmentType throws.
                    Alignment align = tr.GetObject(alignId, OpenMode.ForRead) as Alignment;

                    if (align.AlignmentType == AlignmentType.Rail)
                    {
                        isRail = true;
                    }
                    tr.Commit();
            
            }

            return (isRail);
        }
   }
}
