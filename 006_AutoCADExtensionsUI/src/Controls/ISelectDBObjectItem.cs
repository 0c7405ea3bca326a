using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutoCAD.Extensions.UI.Controls
{
    public interface ISelectDBObjectItem<T> where T : DBObject
    {
        /// <summary>
        /// ObjectId of the DBObject for the item.
        /// </summary>
        ObjectId<T> ObjectId { get; set; }
    }
}
