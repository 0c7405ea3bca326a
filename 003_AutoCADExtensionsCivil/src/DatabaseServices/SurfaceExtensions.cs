/*
 * Finds and picks Civil surfaces filtered by FlaggedSurfaceType. GetSurfaceIds checks each surface
 * id's runtime class against the cached RX classes through IsType; PickSurface prompts in the
 * current document, takes its candidates from the active Civil document with the same flags, and
 * adds a matching type filter unless every flag is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using Surface = Autodesk.Civil.DatabaseServices.Surface;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class SurfaceExtensions
    {
        public static IEnumerable<ObjectId<Surface>> GetSurfaceIds(this CivilDocument civilDoc, FlaggedSurfaceType surfacetype)
        {
            // The query is lazy, so the class check runs, and the document is read, only when the
            // result is enumerated.
            return civilDoc.GetSurfaceIds().Cast<ObjectId>()
                           .Where(id => id.IsType(surfacetype))
                           .Select(surfaceId => new ObjectId<Surface>(surfaceId));
        }

        public static IEnumerable<ObjectId<Surface>> GetSurfacesFromActiveDwg(FlaggedSurfaceType surfaceType)
        {
            return CivilApplication.ActiveDocument.GetSurfaceIds(surfaceType);
        }

        public static PromptEntityIdResult<Surface> PickSurface(string message, FlaggedSurfaceType surfaceType)
        {
            var filter = new List<Type>();

            // HasFlag(All) holds only when all four bits are set; for GridSurface | TinSurface
            // (value 5) the filter gets GridSurface and TinSurface, while All or 15 leaves it
            // empty.
            if (!surfaceType.HasFlag(FlaggedSurfaceType.All))
            {
                if (surfaceType.HasFlag(FlaggedSurfaceType.GridSurface))
                    filter.Add(typeof(GridSurface));
                if (surfaceType.HasFlag(FlaggedSurfaceType.GridVolumeSurface))
                    filter.Add(typeof(GridVolumeSurface));
                if (surfaceType.HasFlag(FlaggedSurfaceType.TinSurface))
                    filter.Add(typeof(TinSurface));
                if (surfaceType.HasFlag(FlaggedSurfaceType.TinVolumeSurface))
                    filter.Add(typeof(TinVolumeSurface));
            }

            return PromptEntityExtension.GetEntityId(Application.DocumentManager.CurrentDocument.Editor, message, () => GetSurfacesFromActiveDwg(surfaceType), "Name", filter.ToArray());
        }

        /// <summary>
        /// Looked up once when the class is initialised and reused by IsType for every id.
        /// </summary>
        private static readonly RXClass GridSurfaceClass = RXObject.GetClass(typeof(GridSurface));
        private static readonly RXClass GridVolumeSurfaceClass = RXObject.GetClass(typeof(GridVolumeSurface));
        private static readonly RXClass TinSurfaceClass = RXObject.GetClass(typeof(TinSurface));
        private static readonly RXClass TinVolumeSurfaceClass = RXObject.GetClass(typeof(TinVolumeSurface));

        /// <summary>
        /// Compares the exact runtime class with ==, testing flags in a fixed order and returning
        /// at the first match; a flag value of 0 or an id of another class gives false.
        /// </summary>
        public static bool IsType(this ObjectId objectId, FlaggedSurfaceType surfaceType)
        {
            if (surfaceType.HasFlag(FlaggedSurfaceType.GridSurface) && objectId.ObjectClass == GridSurfaceClass)
                return true;
            if (surfaceType.HasFlag(FlaggedSurfaceType.GridVolumeSurface) && objectId.ObjectClass == GridVolumeSurfaceClass)
                return true;
            if (surfaceType.HasFlag(FlaggedSurfaceType.TinSurface) && objectId.ObjectClass == TinSurfaceClass)
                return true;
            if (surfaceType.HasFlag(FlaggedSurfaceType.TinVolumeSurface) && objectId.ObjectClass == TinVolumeSurfaceClass)
                return true;
            return false;
        }
    }
}
