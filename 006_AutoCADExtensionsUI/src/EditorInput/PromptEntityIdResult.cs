using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace AutoCAD.Extensions.EditorInput
{
    /// <summary>The result of <see cref="PromptEntityExtension.GetEntityId{T}"/>: the status and the picked entity.</summary>
    public class PromptEntityIdResult<T> : PromptResult where T : DBObject
    {
        public PromptEntityIdResult(PromptStatus status, ObjectId<T> pickedEntity) : base(status, string.Empty)
        {
            PickedEntity = pickedEntity;
        }

        public ObjectId<T> PickedEntity { get; }
    }
}
