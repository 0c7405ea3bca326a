/*
 * Lists the profiles of all alignments in a Civil document, lets the user pick one of an
 * alignment's profiles, and reads a profile elevation without throwing.
 */
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class ProfileExtensions
    {
        public static IEnumerable<ObjectId<Profile>> GetAllProfiles(this CivilDocument civilDoc)
        {
            return civilDoc.GetAllAlignments(false, FlaggedAlignmentType.All)
                           .SelectMany(a => a.GetProfiles());
        }

        public static PromptEntityIdResult<Profile> PickProfile(this ObjectId<Alignment> alignmentId, string message)
        {
            return PromptEntityExtension.GetEntityId(Application.DocumentManager.CurrentDocument.Editor, message, () => alignmentId.GetProfiles(), "Name");
        }

        public static double? SaveGetElevationAt(this Profile profile, Station station)
        {
            try
            {
                // The bounds are inclusive and compared through Station operators; for a profile
                // from 0 to 500, station 600 returns null, and an ArgumentException from
                // ElevationAt also yields null instead of propagating.
                return station >= profile.StartingStation && station <= profile.EndingStation ? profile.ElevationAt(station.Value) : (double?)null;
            }
            catch (System.ArgumentException)
            {
                return null;
            }
        }
    }
}
