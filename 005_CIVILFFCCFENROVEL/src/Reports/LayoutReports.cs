/*
 * Builds string rows for horizontal-alignment reports, either one row per geometric element or one
 * row per sampled station. Both methods open the alignment read-only inside their own transaction
 * on the active document's database, so the id must belong to that drawing. Each method also
 * defines its own local helpers that close over the opened alignment. One helper returns the
 * azimuth in degrees, and another returns the applied cant scaled by 1000, with -1 on any failure.
 * Numbers are formatted with a thousands separator and fixed decimals. The result is returned as a
 * Tuple of a RESULT and the row list, so callers get the rows even when the status is not OK.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using System;
using System.Collections.Generic;
using CIVIL_FFCC_FENROVEL.C3DUtils;
using CIVIL_FFCC_FENROVEL.Constants;
using Autodesk.AutoCAD.ApplicationServices.Core;

namespace CIVIL_FFCC_FENROVEL.Reports
{
    public class LayoutReports
    {
        #region Reportes tipo 
        /// <summary>
        /// Walks the alignment's entity chain from FirstEntity through EntityAfter, stopping after
        /// LastEntity. Each row holds these columns in order: number, type code, length, start
        /// station, start X, start Y, radius, spiral A, start azimuth and cant. Cells that do not
        /// apply to a type are left empty. A spiral-curve-spiral entity yields three rows, so the
        /// row numbers do not count entities.
        /// </summary>
        public static Tuple<RESULT, List<string[]>> LayoutReportByEntities(ObjectId alignId)
        {
            // The database comes from the active document, not from alignId.Database.
            Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            List<string[]> data = new List<string[]>();
            RESULT res = RESULT.OK;

            using (Transaction accTrans = acCurDb.TransactionManager.StartTransaction())
            {
                Alignment alignment = accTrans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                RailAlignmentInfo info = alignment.RailAlignmentInfo;

                // The first derivative at a point gives the tangent direction. Atan2(X, Y)
                // measures that direction from +Y turning toward +X, and adding 2π before the
                // modulo keeps the angle in [0, 2π). For example, tangent (1,0) gives π/2, which
                // is 90; tangent (0,-1) gives 180; and tangent (-1,0) gives -π/2 + 2π, which is
                // 270.
                double getAzimut(double X, double Y)
                {
                    Vector3d normal = alignment.GetFirstDerivative(new Point3d(X, Y, 0));
                    double radianes = (Math.Atan2(normal.X, normal.Y) + 2 * Math.PI) % (2 * Math.PI);
                    return 180 * radianes / Math.PI;
                }

                // Any exception from the cant lookup, for example at a station with no cant data,
                // is swallowed. The helper then returns -1, which appears in the report as
                // -1.0000.
                double getCant(double sta)
                {
                    try
                    {
                        RailCANTInfo cantInfo = info.GetCantInfoAtStation(sta);
                        return 1000 * cantInfo.AppliedCANT;
                    }
                    catch
                    {
                        return -1.0;
                    }
                }
                // Entity ids are the alignment's own integer ids, not positions. The loop follows
                // links between them rather than counting from one id to the next.
                int entityId = alignment.Entities.FirstEntity;
                int lastEntityId = alignment.Entities.LastEntity;
                int entityNumber = 1;
                // The exit test sits after the switch, so the last entity is emitted before the
                // loop ends.
                while (true)
                {
                    AlignmentEntity entity = alignment.Entities.EntityAtId(entityId);
                    switch (entity.EntityType)
                    {
                        case AlignmentEntityType.Line:
                            AlignmentLine line = entity as AlignmentLine;
                            // Straight lines leave the radius, spiral A and cant cells empty,
                            // which keeps every row at ten cells.
                            data.Add(new string[]
                            {       entityNumber.ToString(),
                                    "RECT",
                                    string.Format("{0:#,0.000}",line.Length),
                                    string.Format("{0:#,0.000}",line.StartStation),
                                    string.Format("{0:#,0.0000}",line.StartPoint.X),
                                    string.Format("{0:#,0.0000}",line.StartPoint.Y),
                                    "",
                                    "",
                                    string.Format("{0:#,0.0000}",getAzimut(line.StartPoint.X, line.StartPoint.Y)),
                                    "",
                            });
                            entityNumber = entityNumber + 1;
                            break;
                        case AlignmentEntityType.Arc:
                            AlignmentArc arc = entity as AlignmentArc;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "CURV",
                                        string.Format("{0:#,0.000}",arc.Length),
                                        string.Format("{0:#,0.000}",arc.StartStation),
                                        string.Format("{0:#,0.0000}",arc.StartPoint.X),
                                        string.Format("{0:#,0.0000}",arc.StartPoint.Y),
                                        string.Format("{0:#,0.000}",arc.Radius),
                                        "",
                                        string.Format("{0:#,0.0000}",getAzimut(arc.StartPoint.X, arc.StartPoint.Y)),
                                        string.Format("{0:#,0.0000}",getCant(.5* arc.StartStation + .5*arc.EndStation)),
                                });
                            entityNumber = entityNumber + 1;
                            break;
                        case AlignmentEntityType.Spiral:
                            AlignmentSpiral spi = entity as AlignmentSpiral;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "CLOT",
                                        string.Format("{0:#,0.000}",spi.Length),
                                        string.Format("{0:#,0.000}",spi.StartStation),
                                        string.Format("{0:#,0.0000}",spi.StartPoint.X),
                                        string.Format("{0:#,0.0000}",spi.StartPoint.Y),
                                        "",
                                        string.Format("{0:#,0.000}",spi.A),
                                        string.Format("{0:#,0.0000}",getAzimut(spi.StartPoint.X, spi.StartPoint.Y)),
                                        ""
                                });
                            entityNumber = entityNumber + 1;
                            break;
                        // The compound entity is split into spiral in, arc and spiral out. Each
                        // part gets its own number, and only the arc gets a cant value.
                        case AlignmentEntityType.SpiralCurveSpiral:
                            AlignmentSCS scs = entity as AlignmentSCS;
                            AlignmentSubEntitySpiral spi1 = scs.SpiralIn;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "CLOT",
                                        string.Format("{0:#,0.000}",spi1.Length),
                                        string.Format("{0:#,0.000}",spi1.StartStation),
                                        string.Format("{0:#,0.0000}",spi1.StartPoint.X),
                                        string.Format("{0:#,0.0000}",spi1.StartPoint.Y),
                                        "",
                                        string.Format("{0:#,0.000}",spi1.A),
                                        string.Format("{0:#,0.0000}",getAzimut(spi1.StartPoint.X, spi1.StartPoint.Y)),
                                        ""
                                });
                            entityNumber = entityNumber + 1;
                            AlignmentSubEntityArc arc1 = scs.Arc;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "CURV",
                                        string.Format("{0:#,0.000}",arc1.Length),
                                        string.Format("{0:#,0.000}",arc1.StartStation),
                                        string.Format("{0:#,0.0000}",arc1.StartPoint.X),
                                        string.Format("{0:#,0.0000}",arc1.StartPoint.Y),
                                        string.Format("{0:#,0.000}",arc1.Radius),
                                        "",
                                        string.Format("{0:#,0.0000}",getAzimut(arc1.StartPoint.X, arc1.StartPoint.Y)),
                                        string.Format("{0:#,0.0000}",getCant(.5* arc1.StartStation + .5*arc1.EndStation)),
                                });
                            entityNumber = entityNumber + 1;
                            AlignmentSubEntitySpiral spi2 = scs.SpiralOut;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "CLOT",
                                        string.Format("{0:#,0.000}",spi2.Length),
                                        string.Format("{0:#,0.000}",spi2.StartStation),
                                        string.Format("{0:#,0.0000}",spi2.StartPoint.X),
                                        string.Format("{0:#,0.0000}",spi2.StartPoint.Y),
                                        "",
                                        string.Format("{0:#,0.000}",spi2.A),
                                        string.Format("{0:#,0.0000}",getAzimut(spi2.StartPoint.X, spi2.StartPoint.Y)),
                                        ""
                                });
                            entityNumber = entityNumber + 1;
                            break;
                        default:
                            // An unhandled entity type adds no row but still uses up a number,
                            // which leaves a gap in the numbering. The status stays UNKOWN_ENTITY
                            // for the rest of the walk.
                            res = RESULT.UNKOWN_ENTITY;
                            entityNumber = entityNumber + 1;
                            break;
                    }
                    if (entityId == lastEntityId) break;
                    entityId = entity.EntityAfter;

                }
                // The alignment was only read, so committing simply ends the transaction.
                accTrans.Commit();
            }

            return new Tuple<RESULT, List<string[]>>(res, data);
        }

        /// <summary>
        /// Samples the alignment at the stations returned by StationFromAlignment.Get for the given
        /// interval, which defaults to 20. Each row holds station, type, X, Y, radius, azimuth,
        /// cant, profile elevation and terrain elevation. The cant column is filled only when
        /// hasCant is true, and a null profile or terrain leaves its column empty. The status is
        /// never changed from OK.
        /// </summary>
        public static Tuple<RESULT, List<string[]>> LayoutReportByStations(ObjectId alignId, Profile profile, Profile terrain, bool hasCant, double interval = 20)
        {
            Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            List<string[]> data = new List<string[]>();
            RESULT res = RESULT.OK;

            using (Transaction accTrans = acCurDb.TransactionManager.StartTransaction())
            {
                Alignment alignment = accTrans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                List<Station> listStation = StationFromAlignment.Get(alignment, interval);
                RailAlignmentInfo info = alignment.RailAlignmentInfo;

                double getAzimut(double X, double Y)
                {
                    Vector3d normal = alignment.GetFirstDerivative(new Point3d(X, Y, 0));
                    double radianes = (Math.Atan2(normal.X, normal.Y) + 2 * Math.PI) % (2 * Math.PI);
                    return 180 * radianes / Math.PI;
                }

                // Arcs are labelled "CIRC" here, whereas the by-entities report uses "CURV". Any
                // type not handled below gives "----".
                string getEntityType(double sta)
                {
                    AlignmentEntityType entityType = alignment.Entities.EntityAtStation(sta).EntityType;
                    if (entityType == AlignmentEntityType.Line)
                    {
                        return "RECT";
                    }
                    if (entityType == AlignmentEntityType.Arc)
                    {
                        return "CIRC";
                    }
                    if (entityType == AlignmentEntityType.Spiral)
                    {
                        return "CLOT";
                    }
                    if (entityType == AlignmentEntityType.SpiralCurveSpiral)
                    {
                        AlignmentEntity entity = alignment.Entities.EntityAtStation(sta);
                        AlignmentSubEntityArc arc = (entity as AlignmentSCS).Arc;
                        // Inside a spiral-curve-spiral, the station is compared with the arc's
                        // inclusive station range. A station exactly at the arc's start or end is
                        // therefore labelled "CIRC".
                        if (sta >= arc.StartStation && sta <= arc.EndStation)
                        {
                            return "CIRC";
                        }
                        else
                        {
                            return "CLOT";
                        }
                    }
                    return "----";
                }

                double getCant(double sta)
                {
                    try
                    {
                        RailCANTInfo cantInfo = info.GetCantInfoAtStation(sta);
                        return 1000 * cantInfo.AppliedCANT;
                    }
                    catch
                    {
                        return -1.0;
                    }
                }
                foreach (Station station in listStation)
                {
                    double rawStation = station.RawStation;
                    // The radius is read 0.001 before each station except the first. At a station
                    // where one element ends and the next begins, the radius therefore comes from
                    // the element that ends there. For example, at 120.000 where a line meets an
                    // arc, the value read at 119.999 belongs to the line.
                    double correctedStation = (rawStation != alignment.StartingStation) ? rawStation - 0.001 : rawStation;
                    double radio = alignment.GetInstantaneousRadius(correctedStation);
                    // Every row has nine cells, whatever the optional flags, so the column set
                    // stays fixed.
                    data.Add(new string[]
                    {
                        string.Format("{0:#,0.000}",station.RawStation),
                        getEntityType(station.RawStation),
                        string.Format("{0:#,0.0000}",station.Location.X),
                        string.Format("{0:#,0.0000}",station.Location.Y),
                        string.Format("{0:#,0.000}",(double.IsInfinity(radio))?"":(object)radio),
                        string.Format("{0:#,0.000}",getAzimut(station.Location.X, station.Location.Y)),
                        (hasCant)?string.Format("{0:#,0.00}",getCant(station.RawStation)):string.Empty,
                        (profile != null)?string.Format("{0:#,0.00}", profile.ElevationAt(station.RawStation)):string.Empty,
                        (terrain != null) ? string.Format("{0:#,0.00}", terrain.ElevationAt(station.RawStation)) : string.Empty
                    });
                }
                accTrans.Commit();
            }

            return new Tuple<RESULT, List<string[]>>(res, data);
        }
        #endregion
    }
}
