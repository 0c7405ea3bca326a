/*
 * Prompts the user in the active drawing's editor to pick one Civil 3D alignment and returns its
 * ObjectId. It returns ObjectId.Null when the prompt ends with any status other than OK, such as a
 * cancel.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

using Autodesk.Civil.DatabaseServices;


namespace CIVIL_FFCC_FENROVEL.C3DUtils
{
    public class SelectAlignment
    {
        public static ObjectId GetId(string msg = "Selecciona una alineación")
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
            var db = doc.Database;

            ObjectId alignmentId = ObjectId.Null;

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                Editor ed = doc.Editor;
                // Solo permitir selección de Alignment
                PromptEntityOptions opts = new PromptEntityOptions($"\n{msg}");

                // SetRejectMessage has to come before AddAllowedClass, or AutoCAD throws when the
                // allowed class is added.
                opts.SetRejectMessage("\nEl objeto debe ser una alineación");
                // Passing false also accepts entities whose class derives from Alignment.
                opts.AddAllowedClass(typeof(Alignment), false);

                PromptEntityResult res = ed.GetEntity(opts);
                
                if (res.Status == PromptStatus.OK)
                {
                    alignmentId = res.ObjectId;
                }

                tr.Commit();
            }
            return alignmentId;
        }
    }
}
