// Stand-in for the AutoCAD / Civil 3D API (gravity pipe networks of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "Network" is an object of the drawing; its parts name it in "NetworkId". A "Pipe" runs from "StartPoint" to
// "EndPoint" between the structures "StartStructureId" and "EndStructureId"; a "Structure" stands at "Location".
// Lengths, slopes, bearings and connections follow from that geometry; covers, grade lines, sizes (a structure's
// "RimToSumpHeight" among them), shapes, flow data and a part's reference alignment ("RefAlignmentId") are data that
// the drawing holds, given back as they are.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public ObjectIdCollection GetPipeNetworkIds() => IdsOf<DatabaseServices.Network>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Network : DBObject
    {
        [JsonProperty(Order = -6)]
        public string Name { get; set; } = "";
        public ObjectIdCollection GetPipeIds() => Database.IdsOf<Pipe>(p => p.NetworkId == ObjectId);
        public ObjectIdCollection GetStructureIds() => Database.IdsOf<Structure>(p => p.NetworkId == ObjectId);
    }

    /// <summary>What gravity and pressure pipes share: their slope and bearing.</summary>
    internal static class Parts
    {
        /// <summary>Rise over run, from the start to the end.</summary>
        internal static double Slope(Point3d start, Point3d end)
        {
            double run = start.Convert2d().DistanceTo(end.Convert2d());
            return run == 0 ? 0 : (end.Z - start.Z) / run;
        }

        /// <summary>The direction in plan from the start to the end, radians counter-clockwise from the X axis.</summary>
        internal static double Bearing(Point3d start, Point3d end) => (end - start).Convert2d().Angle;
    }

    /// <summary>A field of a part's data (the project reads none of its members).</summary>
    public partial class PartDataField { }

    public partial class PartDataRecord
    {
        private readonly List<PartDataField> _fields;
        internal PartDataRecord(List<PartDataField> fields) { _fields = fields; }
        public PartDataField[] GetAllDataFields() => _fields.ToArray();
    }

    /// <summary>A part of a gravity network.</summary>
    public abstract partial class Part : Entity
    {
        [JsonProperty]
        public ObjectId NetworkId { get; set; }
        [JsonProperty("PartData")]
        internal List<PartDataField> Fields { get; private set; } = new List<PartDataField>();
        [JsonProperty]
        public string RuleSetStyleName { get; set; } = "";
        [JsonProperty]
        public bool OverrideRuleSet { get; set; }
        [JsonProperty]
        public string RefSurfaceName { get; set; } = "";
        [JsonProperty]
        public double InnerDiameterOrWidth { get; set; }
        [JsonProperty]
        public ObjectId RefAlignmentId { get; set; }

        public PartDataRecord PartData => new PartDataRecord(Fields);
        public string RefAlignmentName => RefAlignmentId.IsNull ? "" : ((Alignment)RefAlignmentId.GetObject(OpenMode.ForRead)).Name;
        public string NetworkName => NetworkId.IsNull ? "" : ((Network)NetworkId.GetObject(OpenMode.ForRead)).Name;
    }

    public partial class Pipe : Part
    {
        [JsonProperty]
        public override Point3d StartPoint { get; set; }
        [JsonProperty]
        public override Point3d EndPoint { get; set; }
        [JsonProperty]
        public ObjectId StartStructureId { get; set; }
        [JsonProperty]
        public ObjectId EndStructureId { get; set; }
        [JsonProperty]
        public string CrossSectionalShape { get; set; } = "";
        [JsonProperty]
        public double OuterDiameterOrWidth { get; set; }
        [JsonProperty]
        public string FlowDirection { get; set; } = "";
        [JsonProperty]
        public string FlowDirectionMethod { get; set; } = "";
        [JsonProperty]
        public double MinimumCover { get; set; }
        [JsonProperty]
        public double MaximumCover { get; set; }
        [JsonProperty]
        public double CoverOfStartPoint { get; set; }
        [JsonProperty]
        public double CoverOfEndpoint { get; set; }
        [JsonProperty]
        public double Radius { get; set; }
        [JsonProperty]
        public double HydraulicGradeLineUp { get; set; }
        [JsonProperty]
        public double HydraulicGradeLineDown { get; set; }
        [JsonProperty]
        public double EnergyGradeLineUp { get; set; }
        [JsonProperty]
        public double EnergyGradeLineDown { get; set; }

        public double Length2D => StartPoint.Convert2d().DistanceTo(EndPoint.Convert2d());
        public double Length3D => StartPoint.DistanceTo(EndPoint);
        public double Slope => Parts.Slope(StartPoint, EndPoint);
        public double Bearing => Parts.Bearing(StartPoint, EndPoint);

        private Structure End(ObjectId id) => id.IsNull ? null : id.GetObject(OpenMode.ForRead) as Structure;
        /// <summary>In plan between the centres of the two structures (the pipe's own ends where it has none).</summary>
        public double Length2DCenterToCenter =>
            (End(StartStructureId)?.Location ?? StartPoint).Convert2d().DistanceTo((End(EndStructureId)?.Location ?? EndPoint).Convert2d());
        public double Length3DCenterToCenter => Math.Sqrt(Length2DCenterToCenter * Length2DCenterToCenter + Math.Pow(EndPoint.Z - StartPoint.Z, 2));
        /// <summary>Centre to centre less half the inner width of each structure.</summary>
        public double Length2DToInsideEdge => Length2DCenterToCenter - ((End(StartStructureId)?.InnerDiameterOrWidth ?? 0) + (End(EndStructureId)?.InnerDiameterOrWidth ?? 0)) / 2;
        public double Length3DToInsideEdge => Length2DCenterToCenter == 0 ? 0 : Length3DCenterToCenter * Length2DToInsideEdge / Length2DCenterToCenter;

        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { StartPoint, EndPoint };
    }

    public partial class Structure : Part
    {
        [JsonProperty]
        internal Point3d Location { get; set; }
        [JsonProperty]
        public string PartType { get; set; } = "";
        /// <summary>Radians.</summary>
        [JsonProperty]
        public double Rotation { get; set; }
        [JsonProperty]
        public double RimElevation { get; set; }
        [JsonProperty]
        public double RimToSumpHeight { get; set; }

        public double Northing => Location.Y;
        public double Easting => Location.X;

        public int ConnectedPipesCount
        {
            get
            {
                var id = ObjectId;
                return Database.IdsOf<Pipe>(p => p.StartStructureId == id || p.EndStructureId == id).Count;
            }
        }

        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { Location };
    }
}
