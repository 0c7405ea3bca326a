using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Geometry;
using AutoCAD.Extensions.EditorInput;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.ApplicationServices;
using AutoCAD.Extensions.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class CorridorExtensions
    {
        /// <summary>
        /// Gets all the <see cref="CorridorCollection"/> from the <see cref="CivilDocument"/>.
        /// </summary>
        /// <returns>Returns a list of <see cref="Corridor"/> that is in the <paramref name="civilDoc"/>,
        /// if the dwg does not contain any Corridor the list should be empty.</returns>
        public static IEnumerable<ObjectId<Corridor>> GetAllCorridors(this CivilDocument civilDoc) =>
            civilDoc.CorridorCollection.Select(corridorId => new ObjectId<Corridor>(corridorId));
        /// <summary>
        /// Gets all the <see cref="CorridorCollection"/> from active <see cref="CivilDocument"/>.
        /// </summary>
        /// <returns>Returns a list of <see cref="Corridor"/> that is in the active <see cref="CivilDocument"/>,
        /// if the dwg does not contain any Corridor the list should be empty.</returns>
        public static IEnumerable<ObjectId<Corridor>> GetAllCorridorsFromActiveDwg() =>
            CivilApplication.ActiveDocument.GetAllCorridors();

        /// <summary>
        /// Gets the <see cref="Corridor"/> selected by the <see cref="Editor"/>.
        /// </summary>
        /// <param name="message">The message that is displayed to prompt the user</param>
        /// <returns>Returns <see cref="PromptEntityIdResult{Corridor}"/> containing the status and
        /// if the user did not Cancel and picked a <see cref="Corridor"/> in the dwg the status should be 'OK'
        /// and and the CorridorId.</returns>
        public static PromptEntityIdResult<Corridor> PickCorridor(string message) =>
            Application.DocumentManager.CurrentDocument.Editor.GetEntityId<Corridor>(message, () => GetAllCorridorsFromActiveDwg());
    }
}
