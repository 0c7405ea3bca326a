// Stand-in for the AutoCAD / Civil 3D API (result buffers of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// This stub's enum lists only a few of the host's many DXF group codes; a TypedValue keeps its
    /// code as a short, and a ResultBuffer holds the values in the order they were added.
    /// </summary>
    public enum DxfCode
    {
        Invalid = -9999,
        Start = 0,
        Text = 1,
        LayerName = 8,
        Real = 40,
        Int16 = 70,
        Int32 = 90,
        ExtendedDataAsciiString = 1000,
        ExtendedDataRegAppName = 1001,
        ExtendedDataControlString = 1002,
        ExtendedDataLayerName = 1003,
        ExtendedDataHandle = 1005,
        ExtendedDataXCoordinate = 1010,
        ExtendedDataReal = 1040,
        ExtendedDataDist = 1041,
        ExtendedDataScale = 1042,
        ExtendedDataInteger16 = 1070,
        ExtendedDataInteger32 = 1071,
    }

    public partial struct TypedValue
    {
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

    public sealed partial class ResultBuffer : Runtime.RXObject, IEnumerable<TypedValue>
    {
        private readonly List<TypedValue> _values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { _values.AddRange(values); }
        internal int Count => _values.Count;
        public void Add(TypedValue value) => _values.Add(value);
        public void Add(object value) => _values.Add((TypedValue)value);
        public TypedValue[] AsArray() => _values.ToArray();
        public IEnumerator<TypedValue> GetEnumerator() => _values.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _values.GetEnumerator();
        public override string ToString() => "(" + string.Join(",", _values.Select(v => v.ToString())) + ")";
    }
}
