using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public interface ISelectedDbObject<T> where T : DBObject
    {

        /// <summary>
        /// Update the selected object according to the ObjectId
        /// </summary>
        void UpdateFromObjectId(ObjectId<T> objectId);
    }
}
