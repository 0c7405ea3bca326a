using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System;
using System.Collections.Generic;
using System.Linq;

namespace AutoCAD.Extensions.EditorInput
{
    public static class PromptEntityExtension
    {
        /// <summary>
        /// Prompts for an entity of type <typeparamref name="T"/> (or of the classes allowed) until one of the candidates is picked.
        /// When another entity is picked, the candidates are listed by the property <paramref name="displayMember"/>.
        /// </summary>
        public static PromptEntityIdResult<T> GetEntityId<T>(this Editor editor, string message,
            Func<IEnumerable<ObjectId<T>>> candidates, string displayMember = null, params Type[] allowedClasses) where T : DBObject
        {
            var options = new PromptEntityOptions(message);
            options.SetRejectMessage("\nThe object is no " + typeof(T).Name + ".");
            foreach (var allowedClass in allowedClasses.DefaultIfEmpty(typeof(T)))
                options.AddAllowedClass(allowedClass, false);

            while (true)
            {
                var result = editor.GetEntity(options);
                if (result.Status != PromptStatus.OK)
                    return new PromptEntityIdResult<T>(result.Status, ObjectId<T>.Null);

                var ids = candidates().ToList();
                var picked = new ObjectId<T>(result.ObjectId);
                if (ids.Contains(picked))
                    return new PromptEntityIdResult<T>(PromptStatus.OK, picked);

                editor.WriteMessage("\nThe object is not one of these: " + (displayMember == null
                    ? ids.Count.ToString()
                    : string.Join(", ", TransactionHelper.Wrap(transaction => ids.Select(id =>
                        typeof(T).GetProperty(displayMember).GetValue(id.GetObject(transaction))).ToList(), false, false))) + ".");
            }
        }
    }
}
