/*
 * Defines one command that asks for a centerline alignment and a point beside it, and returns at
 * once if either prompt ends with any status other than OK. All the rest runs inside one
 * TransactionHelper.Wrap call, and its transaction ta opens every id that gets printed. Doubles
 * read from the Civil objects are cast to Station, Distance, Angle or Grade before ToString. The
 * station found for the point is reused for each profile of the picked alignment.
 */
using System.Collections.Generic;
using System.Linq;
using AutoCAD.Extensions.Civil.ApplicationServices;
using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Entity = Autodesk.Civil.DatabaseServices.Entity;
using Station = AutoCAD.Extensions.Civil.DatabaseServices.Station;

namespace CivilExample
{
    /// <summary>
    /// The example's command: it prints what the Civil extensions compute from the drawing, formatted by its ambient settings.
    /// </summary>
    public class CivilCommands
    {
        [CommandMethod("CIVILEXAMPLE")]
        public void ShowCivilValues()
        {
            var editor = Application.DocumentManager.MdiActiveDocument.Editor;
            var civil = CivilApplication.ActiveDocument;
            void Write(string text) => editor.WriteMessage("\n" + text);

            Write("Country: " + ApplicationExtensions.Country);
            var picked = AlignmentExtensions.PickAlignment("\nSelect a centerline: ", false, FlaggedAlignmentType.Centerline);
            if (picked.Status != PromptStatus.OK) return;
            var point = editor.GetPoint("\nPoint beside it: ");
            if (point.Status != PromptStatus.OK) return;

            TransactionHelper.Wrap(ta =>
            {
                // Opens each id in ta and joins the names with ", "; an empty sequence gives an
                // empty string.
                string Names<T>(IEnumerable<ObjectId<T>> ids) where T : Entity => string.Join(", ", ids.Select(id => id.GetObject(ta).Name));

                Write("Alignments: " + Names(civil.GetAllAlignments(false, FlaggedAlignmentType.All)));
                Write("Centerlines of corridors: " + Names(civil.GetAllAlignments(true, FlaggedAlignmentType.Centerline)));
                var alignment = picked.PickedEntity.GetObject(ta);
                Write($"{alignment.Name}: {((Station)alignment.StartingStation).ToString()} to {((Station)alignment.EndingStation).ToString()}, length {((Distance)alignment.Length).ToString()}");
                Write("Offset alignments: " + Names(picked.PickedEntity.GetChildOffsetAlignmentIds(false)));
                // The corridor id goes through a one-element array filtered on IsNull, so an
                // alignment without a corridor prints nothing here and a null id is never opened.
                Write("Corridor: " + Names(new[] { picked.PickedEntity.GetCorridor() }.Where(id => !id.IsNull)));
                // The turning angle is arc length over radius in radians: length 50 and radius 100
                // give 0.5, about 28.6 degrees.
                foreach (var arc in alignment.Entities.OfType<AlignmentArc>())
                    Write($"Arc {((Station)arc.StartStation).ToString()} to {((Station)arc.EndStation).ToString()}, radius {((Distance)arc.Radius).ToString()}, "
                        + $"turning {((Angle)(arc.Length / arc.Radius)).ToString()}; PI " + string.Join(", ", arc.PIPoints().Select(pi =>
                            $"{((Station)pi.PIStation).ToString()} at {((Distance)pi.PIPoint.X).ToString(false)}, {((Distance)pi.PIPoint.Y).ToString(false)}")));

                var (station, offset) = alignment.StationOffset(point.Value.To2d());
                Write($"Point: station {station.ToString()}, offset {offset.ToString()}");
                // A null elevation passes ?. and prints as empty text, while GradeAt takes the raw
                // value of the same station.
                foreach (var profile in picked.PickedEntity.GetProfiles().Select(id => id.GetObject(ta)))
                    Write($"Profile {profile.Name} there: elevation {((Distance?)profile.SaveGetElevationAt(station))?.ToString()}, grade {((Grade)profile.GradeAt(station.Value)).ToString()}");

                Write("TIN surfaces: " + Names(civil.GetSurfaceIds(FlaggedSurfaceType.TinSurface)) + "; all surfaces: " + Names(civil.GetSurfaceIds(FlaggedSurfaceType.All)));
                Write("Corridors: " + Names(civil.GetAllCorridors()));
                // The ?. makes a missing point 2 print as empty text instead of throwing.
                Write("Point 2: " + civil.ContainsCogoPtWithNr(2)?.PointName + "; number of the point at (1210,2150,104.1): "
                    + civil.GetNameByCogoPoint(new Autodesk.AutoCAD.Geometry.Point3d(1210, 2150, 104.1)));
                // PointGroups holds plain ObjectIds, so each one is opened through ta.GetObject
                // and cast, unlike the typed ids above.
                foreach (var group in civil.PointGroups.Select(id => (PointGroup)ta.GetObject(id, OpenMode.ForRead)))
                    Write($"Point group {group.Name}: " + string.Join(", ", group.GetAllCogoPoints(civil).Select(id => id.GetObject(ta).PointName)));
                Write("Description keys: " + string.Join(", ", HostApplicationServices.WorkingDatabase.GetAllPointDescriptionKeyIds().Select(id => id.GetObject(ta).DisplayName)));
            }, false, false);
        }
    }
}
