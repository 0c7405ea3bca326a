/*
 * Flattens a Civil 3D alignment into a numbered list of NAPEntity records, one for each line, arc
 * or spiral piece, reading the geometry inside one transaction. The walk follows the alignment's
 * entity chain from first to last. Grouped entities are split into their sub-entities, so each
 * record describes a single element. Each record carries its start point, its length and an
 * azimuth taken from the curve's first derivative. Radius, spiral A or cant are filled only where
 * the element type has one, and -1 stands in elsewhere. NAPCalculation reads this list to check
 * the curves.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System.Collections.Generic;

namespace CIVIL_FFCC_FENROVEL.NAP
{
    public class NAPAlignmentUtils
    {
        /// <summary>
        /// Records come back in alignment order. N counts from 1 across all emitted pieces, so
        /// numbers stay consecutive even when one entity yields several records.
        /// </summary>
        public static List<NAPEntity> LayoutByEntities(ObjectId alignId)
        {
            List<NAPEntity> NAPEntities = new List<NAPEntity>();
            using (Transaction trans = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
            {
                Alignment alignment = trans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                // Captured by the local getCant function below, so the rail data is read through
                // the same alignment object for every lookup.
                RailAlignmentInfo railAlignmentInfo = alignment.RailAlignmentInfo;
                // Returns the applied cant at a station, scaled by 1000. Any exception from the
                // lookup becomes the -1 sentinel, which NAPCalculation reports as an undefined
                // cant.
                double getCant(double sta)
                {
                    try
                    {
                        RailCANTInfo cantInfo = railAlignmentInfo.GetCantInfoAtStation(sta);
                        return 1000.0 * cantInfo.AppliedCANT;
                    }
                    catch (System.Exception)
                    {
                        return -1.0;
                    }
                }
                // Builds the azimuth from the alignment's tangent vector at the given start point,
                // in degrees rounded to four decimals.
                double getAzimuth(double X, double Y)
                {
                    Vector3d vector = alignment.GetFirstDerivative(new Point3d(X, Y, 0));
                    // Atan2 takes X before Y, so the angle is measured clockwise from the +Y axis.
                    // Adding 2π and taking the remainder maps it into [0, 2π). A tangent (1, 0)
                    // gives π/2, that is 90.0; a tangent (-1, 0) gives -π/2 + 2π, that is 270.0.
                    double angle = (System.Math.Atan2(vector.X, vector.Y) + 2 * System.Math.PI) % (2 * System.Math.PI);
                    return System.Math.Round(180 * angle / System.Math.PI, 4);
                }
                // Entities are linked by id rather than by index, so the loop starts at the first
                // id and follows EntityAfter until it reaches the last id.
                int i = alignment.Entities.FirstEntity;
                int endEntity = alignment.Entities.LastEntity;
                int N = 1;
                while (true)
                {
                    var entity = alignment.Entities.EntityAtId(i);
                    // Plain lines, arcs and spirals each map to one record. Cant is only looked up
                    // for circular pieces, and other types keep -1.
                    switch (entity.EntityType)
                    {
                        case AlignmentEntityType.Line:
                            AlignmentLine line = entity as AlignmentLine;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "RECT",
                                X = line.StartPoint.X,
                                Y = line.StartPoint.Y,
                                Length = line.Length,
                                Radius = -1.0,
                                A = -1.0,
                                Azimuth = getAzimuth(line.StartPoint.X, line.StartPoint.Y),
                                Cant = -1.0
                            });
                            N++;
                            break;
                        // Cant is sampled at the arc's mid-station; for example, stations 100 to
                        // 300 give a lookup at 200.
                        case AlignmentEntityType.Arc:
                            AlignmentArc arc = entity as AlignmentArc;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "CURV",
                                X = arc.StartPoint.X,
                                Y = arc.StartPoint.Y,
                                Length = arc.Length,
                                Radius = arc.Radius,
                                A = -1.0,
                                Azimuth = getAzimuth(arc.StartPoint.X, arc.StartPoint.Y),
                                Cant = getCant(0.5*arc.StartStation+0.5*arc.EndStation),
                            });
                            N++;
                            break;
                        case AlignmentEntityType.Spiral:
                            AlignmentSpiral spiral = entity as AlignmentSpiral;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "CLOT",
                                X = spiral.StartPoint.X,
                                Y = spiral.StartPoint.Y,
                                Length = spiral.Length,
                                Radius = -1.0,
                                A = spiral.A,
                                Azimuth = getAzimuth(spiral.StartPoint.X, spiral.StartPoint.Y),
                                Cant = -1.0,
                            });
                            N++;
                            break;
                        // A spiral-curve-spiral group is emitted as three records in path order:
                        // incoming spiral, arc, outgoing spiral. Each record takes its own
                        // consecutive N.
                        case AlignmentEntityType.SpiralCurveSpiral:
                            AlignmentSCS scs = entity as AlignmentSCS;
                            // Entrada de clotoide
                            AlignmentSubEntitySpiral SpiralIn = scs.SpiralIn;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "CLOT",
                                X = SpiralIn.StartPoint.X,
                                Y = SpiralIn.StartPoint.Y,
                                Length = SpiralIn.Length,
                                Radius = -1.0,
                                A = SpiralIn.A,
                                Azimuth = getAzimuth(SpiralIn.StartPoint.X, SpiralIn.StartPoint.Y),
                                Cant = -1.0,
                            });
                            N++;
                            // Circular
                            AlignmentSubEntityArc circ = scs.Arc;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "CURV",
                                X = circ.StartPoint.X,
                                Y = circ.StartPoint.Y,
                                Length = circ.Length,
                                Radius = circ.Radius,
                                A = -1.0,
                                Azimuth = getAzimuth(circ.StartPoint.X, circ.StartPoint.Y),
                                Cant = getCant(0.5 * circ.StartStation + 0.5 * circ.EndStation),
                            });
                            N++;
                            // Salida de clotoide
                            AlignmentSubEntitySpiral SpiralOut = scs.SpiralOut;
                            NAPEntities.Add(new NAPEntity()
                            {
                                N = N,
                                Typename = "CLOT",
                                X = SpiralOut.StartPoint.X,
                                Y = SpiralOut.StartPoint.Y,
                                Length = SpiralOut.Length,
                                Radius = -1.0,
                                A = SpiralOut.A,
                                Azimuth = getAzimuth(SpiralOut.StartPoint.X, SpiralOut.StartPoint.Y),
                                Cant = -1.0,
                            });
                            N++;
                            break;
                        // Any other grouping is split generically. Each sub-entity is classified
                        // by its runtime type, falling back to RECT when it is neither arc nor
                        // spiral. Only arc pieces get a mid-station cant lookup.
                        default:
                            // Otros grupos (clotoide-curva, curva-clotoide, clotoide-recta...): cada subentidad
                            for (int k = 0; k < entity.SubEntityCount; k++)
                            {
                                AlignmentSubEntity sub = entity[k];
                                AlignmentSubEntityArc subArc = sub as AlignmentSubEntityArc;
                                AlignmentSubEntitySpiral subSpiral = sub as AlignmentSubEntitySpiral;
                                NAPEntities.Add(new NAPEntity()
                                {
                                    N = N,
                                    Typename = subArc != null ? "CURV" : subSpiral != null ? "CLOT" : "RECT",
                                    X = sub.StartPoint.X,
                                    Y = sub.StartPoint.Y,
                                    Length = sub.Length,
                                    Radius = subArc != null ? subArc.Radius : -1.0,
                                    A = subSpiral != null ? subSpiral.A : -1.0,
                                    Azimuth = getAzimuth(sub.StartPoint.X, sub.StartPoint.Y),
                                    Cant = subArc != null ? getCant(0.5 * sub.StartStation + 0.5 * sub.EndStation) : -1.0,
                                });
                                N++;
                            }
                            break;
                    }
                    // The end test comes after the record is added, so the last entity is
                    // included. Testing before the switch would drop it.
                    if (i == endEntity)
                        break;
                    i = entity.EntityAfter;
                }
                // The shown code opens the alignment for read and changes nothing. The commit
                // simply ends the transaction before the list is returned.
                trans.Commit();
            }
            return NAPEntities;
        }
    }
}
