// Stand-in for the AutoCAD / Civil 3D API (pressure networks of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A "PressurePipeNetwork" is an object of the drawing; its parts name it in "NetworkId". A "PressurePipe" runs from
// "StartPoint" to "EndPoint"; a fitting or an appurtenance stands at "Position". "PartData" lists the part's properties
// ({"Name", "Value"}); a part may name its reference alignment ("ReferenceAlignmentId") and surface.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public ObjectIdCollection GetPressurePipeNetworkIds() => IdsOf<DatabaseServices.PressurePipeNetwork>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class PressurePipeNetwork : DBObject
    {
        [JsonProperty(Order = -6)]
        public string Name { get; set; } = "";
        public string DisplayName => Name;
        public ObjectIdCollection GetPipeIds() => Database.IdsOf<PressurePipe>(p => p.NetworkId == ObjectId);
        public ObjectIdCollection GetFittingIds() => Database.IdsOf<PressureFitting>(p => p.NetworkId == ObjectId);
        public ObjectIdCollection GetAppurtenanceIds() => Database.IdsOf<PressureAppurtenance>(p => p.NetworkId == ObjectId);
    }

    public partial class PressurePartProperty
    {
        [JsonProperty]
        public string Name { get; set; } = "";
        [JsonProperty]
        public object Value { get; set; }
    }

    /// <summary>A part's properties; a property's id is its place in the list.</summary>
    public partial class PressurePartData : IEnumerable<PressurePartProperty>
    {
        private readonly List<PressurePartProperty> _items;
        internal PressurePartData(List<PressurePartProperty> items) { _items = items; }
        public uint[] GetAllPropertyIds() => Enumerable.Range(0, _items.Count).Select(i => (uint)i).ToArray();
        public PressurePartProperty GetProperty(uint id) => _items[(int)id];
        public IEnumerator<PressurePartProperty> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public abstract partial class PressurePart : Entity
    {
        [JsonProperty]
        public ObjectId NetworkId { get; set; }
        [JsonProperty("PartData")]
        internal List<PressurePartProperty> Properties { get; private set; } = new List<PressurePartProperty>();
        [JsonProperty]
        public string PartDescription { get; set; } = "";
        [JsonProperty]
        public ObjectId ReferenceAlignmentId { get; set; }
        [JsonProperty]
        public ObjectId ReferenceSurfaceId { get; set; }
        [JsonProperty]
        public string ReferenceSurfaceName { get; set; } = "";

        public PressurePartData PartData => new PressurePartData(Properties);
        public string ReferenceAlignmentName => ReferenceAlignmentId.IsNull ? "" : ((Alignment)ReferenceAlignmentId.GetObject(OpenMode.ForRead)).Name;
    }

    public partial class PressurePipe : PressurePart
    {
        [JsonProperty]
        public override Point3d StartPoint { get; set; }
        [JsonProperty]
        public override Point3d EndPoint { get; set; }
        [JsonProperty]
        public double MaximumCover { get; set; }
        [JsonProperty]
        public double MinimumCover { get; set; }
        [JsonProperty]
        public double NominalDiameter { get; set; }
        [JsonProperty]
        public double OuterDiameter { get; set; }

        public double StartElevation => StartPoint.Z;
        public double EndElevation => EndPoint.Z;
        public double Length2DCenterToCenter => StartPoint.Convert2d().DistanceTo(EndPoint.Convert2d());
        public double Length3DCenterToCenter => StartPoint.DistanceTo(EndPoint);
        public double Slope => Parts.Slope(StartPoint, EndPoint);
        public double Bearing => Parts.Bearing(StartPoint, EndPoint);

        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { StartPoint, EndPoint };
    }

    /// <summary>A fitting: its start point is where it stands.</summary>
    public partial class PressureFitting : PressurePart
    {
        [JsonProperty("Position")]
        public override Point3d StartPoint { get; set; }
        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { StartPoint };
    }

    /// <summary>An appurtenance (a valve...): its start point is where it stands.</summary>
    public partial class PressureAppurtenance : PressurePart
    {
        [JsonProperty("Position")]
        public override Point3d StartPoint { get; set; }
        protected override IEnumerable<Point3d> ExtentsPoints() => new[] { StartPoint };
    }
}
