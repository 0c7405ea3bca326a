/*
 * Extension helpers for Civil 3D alignments that gather, filter and sort alignment ids, walk an
 * alignment's entities down to their spiral, arc and tangent parts, and convert between drawing
 * points and station/offset pairs. The picking methods hand an id list to an editor prompt.
 * PickStationOffset wraps one point prompt in a PickStationOffsetTransient, which draws a red
 * perpendicular line from the alignment and shows a tooltip while the cursor moves. The
 * transient's Update turns each cursor point into a station and offset through the same
 * StationOffset conversion that this class exposes. Disposing the transient when the prompt ends
 * removes the tooltip, the monitor and the line.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;

using AutoCAD.Extensions.Civil.EditorInput;
using AutoCAD.Extensions.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using AutoCAD.Extensions.Geometry;
using AutoCAD.Extensions.UI.Controls;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    public static class AlignmentExtensions
    {
        /// <summary>
        /// Collects alignment ids whose type passes allowedTypes. With requiresCorridor it takes
        /// them from corridor baselines; otherwise it takes every alignment in the document. It
        /// returns them without duplicates, sorted by alignment name.
        /// </summary>
        public static List<ObjectId<Alignment>> GetAllAlignments(this CivilDocument civilDoc, bool requiresCorridor, FlaggedAlignmentType allowedTypes)
        {
            List<ObjectId<Alignment>> alignmentIdCollection = new List<ObjectId<Alignment>>();
            // The GetObject calls below take no transaction argument, so they open objects in the
            // top transaction, which is the one started here.
            using(var ta = HostApplicationServices.WorkingDatabase.TransactionManager.StartTransaction())
            {
                if(requiresCorridor)
                {
                    foreach(ObjectId corridorId in civilDoc.CorridorCollection)
                    {
                        var corridor = (Corridor)corridorId.GetObject(OpenMode.ForRead);
                        foreach(Baseline baseLine in corridor.Baselines)
                        {
                            // An InvalidOperationException while reading one baseline skips only
                            // that baseline, so the other baselines and corridors are still
                            // scanned.
                            try
                            {
                                if(baseLine.AlignmentId != ObjectId.Null)
                                {
                                    if(((Alignment)baseLine.AlignmentId.GetObject(OpenMode.ForRead)).AlignmentType.IsAllowed(allowedTypes))
                                    {
                                        alignmentIdCollection.Add((ObjectId<Alignment>)baseLine.AlignmentId);
                                    }
                                }
                            }
                            catch(InvalidOperationException)
                            {
                                continue;
                            }
                        }
                        
                    }
                    
                }
                else
                {
                    foreach(ObjectId alignmentId in civilDoc.GetAlignmentIds())
                    {
                        if(((Alignment)alignmentId.GetObject(OpenMode.ForRead)).AlignmentType.IsAllowed(allowedTypes))
                        {
                            alignmentIdCollection.Add((ObjectId<Alignment>)alignmentId);
                        }
                    }
                }
                // Several baselines can reference the same alignment, so Distinct is needed before
                // sorting. Each alignment is opened again here only to read its Name as the sort
                // key.
                alignmentIdCollection = alignmentIdCollection.Distinct().OrderBy((ObjectId<Alignment> alignmentId) =>
                {
                    using(var readableAlignment = (Alignment)alignmentId.GetObject(ta, OpenMode.ForRead))
                    {
                        return readableAlignment.Name;
                    }
                }).ToList();
                // The transaction only read objects, and committing ends it before the ids are
                // returned.
                ta.Commit();
            }
            return alignmentIdCollection;
        }

        /// <summary>
        /// Shortcut that runs GetAllAlignments on the active Civil document.
        /// </summary>
        public static List<ObjectId<Alignment>> GetAllAlignmentsFromActiveDwg(bool requiresCorridor, FlaggedAlignmentType allowedTypes)
            => CivilApplication.ActiveDocument.GetAllAlignments(requiresCorridor, allowedTypes);

        /// <summary>
        /// Reads the alignment's child offset alignment ids and wraps each one in a typed ObjectId.
        /// ToArray materialises the result while the alignment is still open.
        /// </summary>
        public static IEnumerable<ObjectId<Alignment>> GetChildOffsetAlignmentIds(this ObjectId<Alignment> alignmentId, bool onlyDynamicUpdate)
            => TransactionHelper.Wrap(ta => 
            {
                using(var readableAlignment = alignmentId.GetObject(ta, OpenMode.ForRead))
                {
                    return readableAlignment.GetChildOffsetAlignmentIds(onlyDynamicUpdate).Cast<ObjectId>().Select(oId => new ObjectId<Alignment>(oId)).ToArray();
                }
            }, false, false);

        /// <summary>
        /// Scans the active document's corridors and returns the first corridor that has a baseline
        /// referencing this alignment. If none matches, it returns ObjectId&lt;Corridor&gt;.Null.
        /// </summary>
        public static ObjectId<Corridor> GetCorridor(this ObjectId<Alignment> alignmentId)
            => TransactionHelper.Wrap(alignmentId.OId.Database, ta => 
            {
                foreach(ObjectId corridorId in CivilApplication.ActiveDocument.CorridorCollection)
                {
                    var corridor = (Corridor)ta.GetObject(corridorId, OpenMode.ForRead);
                    foreach(Baseline baseline in corridor.Baselines)
                    {
                        if(baseline.AlignmentId == alignmentId.OId)
                        {
                            return new ObjectId<Corridor>(corridorId); 
                        }
                    }
                }
                return ObjectId<Corridor>.Null;
            }, false, false);

        public static IEnumerable<AlignmentEntity> GetEntities(this Alignment alignment)
            => alignment.Entities;

        /// <summary>
        /// Maps the single-valued AlignmentType onto the matching bit of FlaggedAlignmentType. Any
        /// type not listed falls back to All.
        /// </summary>
        public static FlaggedAlignmentType GetFlagged(this AlignmentType alignmentType)
        {
            switch(alignmentType)
            {
                case AlignmentType.Centerline:
                    return FlaggedAlignmentType.Centerline;
                case AlignmentType.Offset:
                    return FlaggedAlignmentType.Offset;
                case AlignmentType.CurbReturn:
                    return FlaggedAlignmentType.CurbReturn;
                case AlignmentType.Utility:
                    return FlaggedAlignmentType.Utility;
                case AlignmentType.Rail:
                    return FlaggedAlignmentType.Rail;
                default:
                    return FlaggedAlignmentType.All;
            }
        }

        /// <summary>
        /// A null id yields an empty sequence without opening a transaction. Otherwise it returns
        /// the alignment's profile ids as typed ids.
        /// </summary>
        public static IEnumerable<ObjectId<Profile>> GetProfiles(this ObjectId<Alignment> alignmentId)
        {
            if(alignmentId.IsNull)
            {
                return Enumerable.Empty<ObjectId<Profile>>();
            }
            else
            {
                return TransactionHelper.Wrap(ta => 
                {
                    using(var readableAlignment = alignmentId.GetObject(ta, OpenMode.ForRead))
                    {
                        return readableAlignment.GetProfileIds().Cast<ObjectId>().Select(id => new ObjectId<Profile>(id));
                    }
                }, false, false);
            }
        }

        /// <summary>
        /// HasFlag is true only when every bit of the mapped flag is set in allowed. For example,
        /// Offset passes for allowed = Centerline | Offset but fails for Centerline alone. A type
        /// that maps to All passes only when allowed holds every bit of All.
        /// </summary>
        public static bool IsAllowed(this AlignmentType allowee, FlaggedAlignmentType allowed) =>
            allowed.HasFlag(allowee.GetFlagged());


        /// <summary>
        /// Flattens the lookup into one sequence of sub-entities, in entity order and then in the
        /// order listed within each entity.
        /// </summary>
        public static IEnumerable<AlignmentSubEntity> GetSubEntities(this Alignment alignment) =>
            LookupSubEntities(alignment).SelectMany(subEntities => subEntities);

        /// <summary>
        /// Expands each alignment entity into (entity, sub-entity) pairs and groups them by entity.
        /// Entity types that fall to the default case yield no pairs, so they never appear as keys.
        /// </summary>
        public static IEnumerable<IGrouping<AlignmentEntity, AlignmentSubEntity>> LookupSubEntities(this Alignment alignment) =>
            alignment.Entities.SelectMany(e =>
            {
                switch(e.EntityType)
                {
                    // Each compound type is cast to its concrete class, and its parts are listed
                    // in travel order, for example spiral in, arc, spiral out.
                    case AlignmentEntityType.SpiralCurveSpiral:
                        {
                            var ase = (AlignmentSCS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ase.SpiralIn),
                                (e, ase.Arc),
                                (e, ase.SpiralOut)
                            };
                        }
                    case AlignmentEntityType.SpiralLineSpiral:
                        {
                            var sts = (AlignmentSTS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)sts.SpiralIn),
                                (e, sts.Tangent),
                                (e, sts.SpiralOut),
                            };
                        }
                    // SpiralLine and LineSpiral are read through the AlignmentSTS class, using
                    // only the two parts that exist for each type.
                    case AlignmentEntityType.SpiralLine:
                        {
                            var st = (AlignmentSTS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)st.SpiralIn),
                                (e, st.Tangent),
                            };
                        }
                    case AlignmentEntityType.LineSpiral:
                        {
                            var ts = (AlignmentSTS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ts.Tangent),
                                (e, ts.SpiralOut),
                            };
                        }
                    case AlignmentEntityType.SpiralCurve:
                        {
                            var ase = (AlignmentSCS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ase.SpiralIn),
                                (e, ase.Arc),
                            };
                        }
                    case AlignmentEntityType.CurveSpiral:
                        {
                            var ase = (AlignmentSCS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ase.Arc),
                                (e, ase.SpiralOut),
                            };
                        }
                    case AlignmentEntityType.SpiralSpiralCurveSpiralSpiral:
                        {
                            var ase = (AlignmentSSCSS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ase.Spiral1),
                                (e, ase.Spiral2),
                                (e, ase.Arc),
                                (e, ase.Spiral3),
                                (e, ase.Spiral4),
                            };
                        }
                    case AlignmentEntityType.SpiralCurveSpiralCurveSpiral:
                        {
                            var sc = (AlignmentSCSCS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)sc.Spiral1),
                                (e, sc.Arc1),
                                (e, sc.Spiral2),
                                (e, sc.Arc2),
                                (e, sc.Spiral3),
                            };
                        }
                    case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral:
                        {
                            var sc = (AlignmentSCSSCS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)sc.Spiral1),
                                (e, sc.Arc1),
                                (e, sc.Spiral2),
                                (e, sc.Spiral3),
                                (e, sc.Arc2),
                                (e, sc.Spiral4),
                            };
                        }
                    // A SpiralSpiral entity can arrive as either an AlignmentSTS or an
                    // AlignmentSCS, so the runtime class is tested before the spirals are read.
                    case AlignmentEntityType.SpiralSpiral:
                        {
                            if(e is AlignmentSTS sts)
                            {
                                return new[]
                                {
                                    (e, (AlignmentSubEntity)sts.SpiralIn),
                                    (e, sts.SpiralOut),
                                };
                            }
                            else if(e is AlignmentSCS scs)
                            {
                                return new[]
                                {
                                    (e, (AlignmentSubEntity)scs.SpiralIn),
                                    (e, scs.SpiralOut),
                                };
                            }
                            else
                            {
                                throw new NotImplementedException($"{e.EntityType} not implemented. EntityType is {e.GetType()}");
                            }
                        }
                    // SpiralSpiralCurve is read through AlignmentSSCSS, using only its first two
                    // spirals and the arc.
                    case AlignmentEntityType.SpiralSpiralCurve:
                        {
                            var sssc = (AlignmentSSCSS)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)sssc.Spiral1),
                                (e, sssc.Spiral2),
                                (e, sssc.Arc)
                            };
                        }
                    // These entity types throw. Because ToLookup evaluates the whole sequence, any
                    // alignment containing one makes the call fail at once.
                    case AlignmentEntityType.SpiralCurveSpiralSpiral:
                        {
                            throw new NotImplementedException($"{e.EntityType} not implemented. EntityType is {e.GetType()}");
                        }
                    case AlignmentEntityType.CurveLineCurve:
                        {
                            var ctc = (AlignmentCTC)e;
                            return new[]
                            {
                                (e, (AlignmentSubEntity)ctc.Arc1),
                                (e, ctc.Tangent),
                                (e, ctc.Arc2),
                            };
                        }
                    case AlignmentEntityType.CurveReverseCurve:
                    case AlignmentEntityType.CurveCurveReverseCurve:
                        {
                            throw new NotImplementedException($"{e.EntityType} not implemented. EntityType is {e.GetType()}");
                        }
                    // Simple entities, such as single lines or arcs, have no sub-entities and
                    // contribute nothing.
                    default: return Enumerable.Empty<(AlignmentEntity, AlignmentSubEntity)>();
                }
            }).ToLookup(k => k.Item1, k => k.Item2);

        /// <summary>
        /// Prompts for an alignment. The candidate list is supplied as a delegate over
        /// GetAllAlignmentsFromActiveDwg, and Alignment.Name is passed as the property to show for
        /// each candidate.
        /// </summary>
        public static PromptEntityIdResult<Alignment> PickAlignment(string message, bool requiresCorridor, FlaggedAlignmentType allowedTypes) => 
            Application.DocumentManager.CurrentDocument.Editor.GetEntityId<Alignment>
                (
                    message, 
                    () => GetAllAlignmentsFromActiveDwg(requiresCorridor, allowedTypes),
                    nameof(Alignment.Name)
                );

        /// <summary>
        /// Same prompt as PickAlignment, but the candidates are the offset alignments that are
        /// children of baseAlignment.
        /// </summary>
        public static PromptEntityIdResult<Alignment> PickOffsetAlignment(this ObjectId<Alignment> baseAlignment, string message, bool onlyDynamicUpdate) =>
            Application.DocumentManager.CurrentDocument.Editor.GetEntityId<Alignment>
                (
                    message,
                    () => GetChildOffsetAlignmentIds(baseAlignment, onlyDynamicUpdate),
                    nameof(Alignment.Name)
                );

        /// <summary>
        /// Prompts the user to pick a point on the <see cref="Alignment"/> by station or by offset.
        /// </summary>
        /// <param name="alignment"/>
        /// <param name="message">The message displayed to the user.</param>
        /// <param name="referenceStation">When a referenceStation is provided,
        /// the user picks a location by comparing the offset to the <see cref="Alignment"/> - therefore a single reference <see cref="Station"/> is needed.</param>
        /// <returns><see cref="PromptStationOffsetResult"/></returns>
        public static PromptStationOffsetResult PickOffset(this Alignment alignment, string message, Station referenceStation) => 
            alignment.PickStationOffset(message, PickOnAlignment.Offset, referenceStation);

        /// <summary>
        /// Prompts the user to pick a point on the <see cref="Alignment"/> by station or by offset.
        /// </summary>
        /// <param name="alignment"/>
        /// <param name="message">The message displayed to the user.</param>
        /// <returns><see cref="PromptStationOffsetResult"/></returns>
        public static PromptStationOffsetResult PickStation(this Alignment alignment, string message) => 
            alignment.PickStationOffset(message, PickOnAlignment.Station);

        /// <summary>
        /// Prompts the user to pick a point on the <see cref="Alignment"/> by station or by offset.
        /// </summary>
        /// <param name="alignment"/>
        /// <param name="message">The message displayed to the user.</param>
        /// <param name="pickOnAlignment">Determains whether the user picks by offset or by station.</param>
        /// <param name="referenceStation">When a referenceStation is provided,
        /// the user has to pick just one dimension - <see cref="Station"/> or offset - by comparing the other on the <see cref="Alignment"/>.</param>
        /// <returns><see cref="PromptStationOffsetResult"/></returns>
        public static PromptStationOffsetResult PickStationOffset
            (
                this Alignment alignment,
                string message,
                PickOnAlignment pickOnAlignment,
                Station? referenceStation = null
            )
        {
            // The transient is created before the prompt and disposed after it, so the preview
            // line and tooltip exist only while the user is picking.
            Editor editor = Application.DocumentManager.CurrentDocument.Editor;
            using(new PickStationOffsetTransient(alignment, editor, pickOnAlignment, referenceStation))
            {
                // AllowArbitraryInput lets the user type text instead of clicking. Typed text
                // comes back with Keyword status and is handled below.
                PromptPointResult result = editor.GetPoint(new PromptPointOptions(message) {AllowArbitraryInput = true});

                switch(result.Status)
                {
                    case PromptStatus.Keyword:
                        {
                            // Typed input fills only the dimension being picked; the other one is
                            // zero. For example, typing 125.5 in Station mode gives station 125.5
                            // and offset 0. Text that does not parse returns Error with the typed
                            // text.
                            if(double.TryParse(result.StringResult, out double offsetOrStation))
                            {
                                switch(pickOnAlignment)
                                {
                                    case PickOnAlignment.Station:
                                        return new PromptStationOffsetResult((Station)offsetOrStation, (Distance)0d, result.Value, PromptStatus.OK);
                                    case PickOnAlignment.Offset:
                                        return new PromptStationOffsetResult((Station)0d, (Distance)offsetOrStation, result.Value, PromptStatus.OK);
                                    // Reached only when pickOnAlignment holds neither Station nor
                                    // Offset.
                                    default: throw new ArgumentException();
                                }
                            }
                            return new PromptStationOffsetResult(PromptStatus.Error, result.StringResult);
                        }
                    // A clicked point is converted to station and offset on this alignment. If the
                    // alignment cannot project the point, a message is written to the command line
                    // and an Error result is returned.
                    case PromptStatus.OK:
                        {
                            try
                            {
                                double station = 0;
                                double offset = 0;
                                alignment.StationOffset(result.Value.X, result.Value.Y, ref station, ref offset);
                                return new PromptStationOffsetResult((Station)station, (Distance)offset, result.Value, PromptStatus.OK);
                            }
                            catch(PointNotOnEntityException)
                            {
                                editor.WriteMessage("Der gewählte Punkt befindet sich an keiner Achse.");
                                return new PromptStationOffsetResult(PromptStatus.Error, "Der gewählte Punkt befindet sich an keiner Achse.");
                            }
                        }
                }

                // Every other status, such as a cancel, is passed through together with its
                // string.
                return new PromptStationOffsetResult(result.Status, result.StringResult);
            }
        }

        /// <summary>
        /// Wraps the ref-based PointLocation API, returning the plan coordinates of the point at
        /// the given station and offset.
        /// </summary>
        public static Point2d PointLocation(this Alignment alignment, Station station, Distance offset)
        {
            double easting = 0;
            double northing = 0;
            alignment.PointLocation(station.Value, offset.Value, ref easting, ref northing);
            return new Point2d(easting, northing);
        }

        /// <summary>
        /// Calculates the station and offset for a given point.
        /// </summary>
        /// <param name="alignment"/>
        /// <param name="point">It must be a point on the alignment.</param>
        /// <param name="station">The station value in meters.</param>
        /// <param name="offset">The offset value in meters. Positive values indicate offsets to the right side, negative values to the left.</param>
        /// <returns>Returns the point on the alignment.</returns>
        public static Point2d StationOffset(this Alignment alignment, Point2d point, ref double station, ref double offset)
        {
            // After station and offset are filled in, the returned point is recomputed at that
            // station with zero offset, so it is the foot of the perpendicular on the alignment.
            // For example, a point 3 m right of station 50 gives station 50, offset 3 and the
            // alignment point at 50.
            alignment.StationOffset(point.X, point.Y, ref station, ref offset);
            return alignment.PointLocation((Station)station, (Distance)0d);
        }

        /// <summary>
        /// Tuple form of the conversion. It throws PointNotOnEntityException for points that cannot
        /// be projected, which the transient's Update relies on catching.
        /// </summary>
        public static (Station StA, Distance StO) StationOffset(this Alignment alignment, Point2d point)
        {
            double station = 0;
            double offset = 0;
            alignment.StationOffset(point.X, point.Y, ref station, ref offset);
            return (new Station(station), new Distance(offset));
        }

        /// <summary>
        /// Live preview for PickStationOffset. It owns a tooltip, a point monitor and the
        /// perpendicular line, and it feeds each cursor position into both the tooltip and the
        /// line.
        /// </summary>
        class PickStationOffsetTransient : IDisposable
        {
            readonly Alignment _alignment;
            readonly AlignmentPerpendicular _alignmentPerpendicular;

            readonly Station? _referenceStation;
            readonly PickOnAlignment _pickOnAlignment;
            readonly ToolTip _toolTip = new ToolTip();
            readonly TransientPointMonitor _transientPointMonitor;

            public PickStationOffsetTransient(Alignment alignment, Editor editor, PickOnAlignment pickOnAlignment, Station? referenceStation)
            {
                _alignment = alignment;
                _pickOnAlignment = pickOnAlignment;
                _referenceStation = referenceStation;
                // With no reference station, the line starts at the alignment's starting station
                // until the first cursor update moves it.
                _alignmentPerpendicular = new AlignmentPerpendicular(alignment, referenceStation ?? (Station)_alignment.StartingStation);
                // The monitor receives the preview line and calls Update with each cursor point.
                _transientPointMonitor = new TransientPointMonitor(editor, _alignmentPerpendicular.Perpendicular, Update);
            }

            void Update(Point3d mousePoint)
            {
                try
                {
                    // The cursor is projected onto the alignment. The tooltip then shows only the
                    // dimension being picked.
                    var (station, offset) = _alignment.StationOffset(mousePoint.To2d());

                    _toolTip.UpdateContent(_pickOnAlignment == PickOnAlignment.Station ? station.ToString() : offset.ToString());

                    // With a reference station, the line stays anchored at that station and only
                    // its length follows the cursor's offset. Without one, the line runs from the
                    // nearest alignment point to the cursor.
                    if(_referenceStation.HasValue)
                    {
                        _alignmentPerpendicular.Update(offset);
                    }
                    else
                    {
                        _alignmentPerpendicular.Update(mousePoint);
                    }
                }
                catch(PointNotOnEntityException)
                {
                    // Das Aktualisieren einfach überspringen
                }
            }

            /// <summary>
            /// The line is disposed last, after the monitor that was given it has been disposed.
            /// </summary>
            public void Dispose()
            {
                _toolTip.Dispose();
                _transientPointMonitor.Dispose();
                _alignmentPerpendicular.Dispose();
            }
        }

        /// <summary>
        /// A red line (colour index 1) drawn from a station point on the alignment to an offset
        /// point. StartPoint holds the station point and EndPoint holds the offset point.
        /// </summary>
        class AlignmentPerpendicular : IDisposable
        {
            readonly Alignment _alignment;
            readonly Station _referenceStation;

            public Line Perpendicular { get; }

            public Point3d OffsetPoint
            {
                get => Perpendicular.EndPoint;
                set => Perpendicular.EndPoint = value;
            }

            public Point3d StationPoint
            {
                get => Perpendicular.StartPoint;
                set => Perpendicular.StartPoint = value;
            }

            public AlignmentPerpendicular(Alignment alignment)
            {
                _alignment = alignment;
                // The line is created in memory only and is never added to the database.
                Perpendicular = new Line();
                Perpendicular.SetDatabaseDefaults();
                Perpendicular.ColorIndex = 1;
            }

            /// <summary>
            /// Places the start of the line on the alignment at the reference station, with zero
            /// offset.
            /// </summary>
            public AlignmentPerpendicular(Alignment alignment, Station referenceStation) : this(alignment)
            {
                _referenceStation = referenceStation;
                StationPoint = _alignment.PointLocation(_referenceStation, (Distance)0d).To3d();
            }

            /// <summary>
            /// Moves both ends. The start goes to the closest point on the alignment, without
            /// extending it, and the end goes to the cursor.
            /// </summary>
            public void Update(Point3d mousePoint)
            {
                StationPoint = _alignment.GetClosestPointTo(mousePoint, false);
                OffsetPoint = mousePoint;
            }
            /// <summary>
            /// Moves only the end, to the given offset at the reference station. For example,
            /// reference station 100 with offset -2.5 puts the end 2.5 to the left of station 100.
            /// </summary>
            public void Update(Distance offset) => 
                OffsetPoint = _alignment.PointLocation(_referenceStation, offset).To3d();

            public void Dispose() => Perpendicular.Dispose();
        }
    }
}
