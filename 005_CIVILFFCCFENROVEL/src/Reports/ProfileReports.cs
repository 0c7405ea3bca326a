/*
 * Builds string rows for vertical-profile reports, either one row per profile entity (tangents and
 * vertical curves) or one row per sampled station of the profile's alignment. Each method opens
 * what it needs read-only in its own transaction on the active document's database. Each returns a
 * Tuple of a RESULT and the rows, and neither method ever sets the status to anything but OK.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using CIVIL_FFCC_FENROVEL.C3DUtils;
using CIVIL_FFCC_FENROVEL.Constants;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace CIVIL_FFCC_FENROVEL.Reports
{
    public class ProfileReports
    {
        #region Report by Entities
        /// <summary>
        /// Walks the profile's entity chain from FirstEntity through EntityAfter, stopping after
        /// LastEntity. Each row has twelve cells: number, type, length, grade, radius, K, PVI
        /// station, PVI elevation, start station, start elevation, end station and end elevation.
        /// Entity types other than the four handled add no row and do not advance the number. The
        /// status stays OK in that case, unlike the layout report.
        /// </summary>
        public static Tuple<RESULT, List<string[]>> ProfileReportByEntities(ObjectId profileId)
        {
            Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            List<string[]> data = new List<string[]>();
            RESULT res = RESULT.OK;

            using (Transaction accTrans = acCurDb.TransactionManager.StartTransaction())
            {
                Profile profile = accTrans.GetObject(profileId, OpenMode.ForRead) as Profile;
                uint entityId = profile.Entities.FirstEntity;
                uint lastEntityId = profile.Entities.LastEntity;
                uint entityNumber = 1;
                while (true)
                {
                    ProfileEntity entity = profile.Entities.EntityAtId(entityId);
                    switch (entity.EntityType)
                    {
                        case ProfileEntityType.Tangent:
                            ProfileTangent tangente = entity as ProfileTangent;
                            data.Add(new string[]
                            {       entityNumber.ToString(),
                                    tangente.Grade>0 ? "RAMP" : "PEND",
                                    string.Format("{0:#,0.000}",tangente.Length),
                                    string.Format("{0:#,0.000}",tangente.Grade),
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    "",
                                    ""
                            });
                            entityNumber = entityNumber + 1;
                            break;
                        case ProfileEntityType.ParabolaSymmetric:
                            ProfileParabolaSymmetric symparab = entity as ProfileParabolaSymmetric;
                            data.Add(new string[]
                            {       entityNumber.ToString(),
                                    "ACUER",
                                    symparab.Length.ToString(),
                                    "",
                                    string.Format("{0:#,0.000}",symparab.Radius),
                                    string.Format("{0:#,0.000}",symparab.K),
                                    string.Format("{0:#,0.000}",symparab.PVIStation),
                                    string.Format("{0:#,0.000}",symparab.PVIElevation),
                                    string.Format("{0:#,0.000}",symparab.StartStation),
                                    string.Format("{0:#,0.000}",symparab.StartElevation),
                                    string.Format("{0:#,0.000}",symparab.EndStation),
                                    string.Format("{0:#,0.000}",symparab.EndElevation),
                            });
                            entityNumber = entityNumber + 1;
                            break;
                        case ProfileEntityType.ParabolaAsymmetric:
                            // The asymmetric parabola row leaves the radius cell empty.
                            ProfileParabolaAsymmetric asymParab = entity as ProfileParabolaAsymmetric;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "ACUER",
                                        string.Format("{0:#,0.000}",asymParab.Length),
                                        "",
                                        "",
                                        string.Format("{0:#,0.000}",asymParab.K),
                                        string.Format("{0:#,0.000}",asymParab.PVIStation),
                                        string.Format("{0:#,0.000}",asymParab.PVIElevation),
                                        string.Format("{0:#,0.000}",asymParab.StartStation),
                                        string.Format("{0:#,0.000}",asymParab.StartElevation),
                                        string.Format("{0:#,0.000}",asymParab.EndStation),
                                        string.Format("{0:#,0.000}",asymParab.EndElevation),
                                });
                            entityNumber = entityNumber + 1;
                            break;
                        case ProfileEntityType.Circular:
                            ProfileCircular arc = entity as ProfileCircular;
                            data.Add(new string[]
                                {       entityNumber.ToString(),
                                        "ACUER",
                                        string.Format("{0:#,0.000}",arc.Length),
                                        "",
                                        string.Format("{0:#,0.000}",arc.Radius),
                                        string.Format("{0:#,0.000}",arc.K),
                                        string.Format("{0:#,0.000}",arc.PVIStation),
                                        string.Format("{0:#,0.000}",arc.PVIElevation),
                                        string.Format("{0:#,0.000}",arc.StartStation),
                                        string.Format("{0:#,0.000}",arc.StartElevation),
                                        string.Format("{0:#,0.000}",arc.EndStation),
                                        string.Format("{0:#,0.000}",arc.EndElevation),
                                });
                            entityNumber = entityNumber + 1;
                            break;
                    }
                    // The exit test runs after the row is added, so the last entity is included.
                    if (entityId == lastEntityId) break;
                    entityId = entity.EntityAfter;
                }
                accTrans.Commit();
            }

            return new Tuple<RESULT, List<string[]>>(res, data);
        }
        #endregion
        #region Report by stations

        /// <summary>
        /// Takes profile and terrain as objects that are already open, and uses profile.AlignmentId
        /// to find the alignment whose stations are sampled at the given interval, which defaults
        /// to 20. Each row is station, "COTA", profile elevation, grade and terrain elevation. The
        /// grade column is filled only when hasGrade is true, and the terrain column only when
        /// terrain is not null.
        /// </summary>
        public static Tuple<RESULT, List<string[]>> ProfileReportByStations(Profile profile, Profile terrain, bool hasGrade, double interval = 20)
        {
            Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            List<string[]> data = new List<string[]>();
            RESULT res = RESULT.OK;

            using (Transaction accTrans = acCurDb.TransactionManager.StartTransaction())
            {

                // This transaction opens only the alignment; the two Profile objects come from the
                // caller.
                ObjectId alignId = profile.AlignmentId;
                Alignment alignment = accTrans.GetObject(alignId, OpenMode.ForRead) as Alignment;
                List<Station> listStation = StationFromAlignment.Get(alignment, interval);
                foreach (Station station in listStation)
                {
                    string cota_terreno = (terrain != null) ? string.Format("{0:#,0.000}", terrain.ElevationAt(station.RawStation)) : string.Empty;
                    // The grade is multiplied by 1000, so a grade of 0.012 is shown as 12.000.
                    string pendiente = (hasGrade) ? string.Format("{0:#,0.000}", 1000 * profile.GradeAt(station.RawStation)) : string.Empty;

                    data.Add(new string[]
                    {
                            string.Format("{0:#,0.000}",station.RawStation),
                            "COTA",
                            string.Format("{0:#,0.000}",profile.ElevationAt(station.RawStation)),
                            pendiente,
                            cota_terreno
                    });
                }
                
                accTrans.Commit();
            }

            return new Tuple<RESULT, List<string[]>>(res, data);
        }
        #endregion
    }
}
