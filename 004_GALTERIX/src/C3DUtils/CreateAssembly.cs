/*
 * Adds a railway assembly with the given name at the drawing origin to the active Civil document
 * and returns the new assembly's id.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

namespace GALTERIX.C3DUtils
{
    public class CreateAssembly
    {
        public static ObjectId Create(string name)
        {
            CivilDocument civilDoc = CivilApplication.ActiveDocument;

            return civilDoc.AssemblyCollection.Add(name, AssemblyType.Railway, new Point3d(0, 0, 0));
        }
    }
}
