using AutoCAD.Extensions.Civil.DatabaseServices;
using AutoCAD.Extensions.EditorInput;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System;

namespace AutoCAD.Extensions.Civil.EditorInput
{
    /// <summary>
    /// Store the station value of the entity which is selected by the user in the prompt method.
    /// </summary>
    public class PromptStationOffsetResult : PromptResult
    {
        /// <summary>
        /// Station
        /// </summary>
        public Station Station { get; }

        /// <summary>
        /// Offset
        /// </summary>
        public Distance Offset { get; }

        /// <summary>
        /// Picked point
        /// </summary>
        public Point3d PickedPoint { get; }

        /// <summary>
        /// Creates new PromptStationOffsetResult instance with failed prompt status.
        /// </summary>
        /// <param name="status">The status code to be returned by this PromptResult instance. This value has to be one of those listed by PromptStatus.</param>
        /// <param name="stringResult">String result.</param>
        public PromptStationOffsetResult(PromptStatus status, string stringResult) : this((Station)0d, (Distance)0d, Point3d.Origin, status, stringResult) { }

        /// <summary>
        /// Creates a new PromptStationOffsetResult instance with a valid PromptStatus code.
        /// </summary>
        /// <param name="value">Station value to be returned by this PromptStationOffsetResult instance.</param>
        /// <param name="offset">Offset from alignment.</param>
        /// <param name="pickedPoint">Picked point.</param>
        /// <param name="status">The status code to be returned by this PromptResult instance. This value has to be one of those listed by PromptStatus.</param>
        public PromptStationOffsetResult(Station value, Distance offset, Point3d pickedPoint, PromptStatus status) : this(value, offset, pickedPoint, status, value.ToString()) { }

        /// <summary>
        /// Creates a new PromptStationOffsetResult instance with a valid PromptStatus code.
        /// </summary>
        /// <param name="value">Station value to be returned by this PromptStationResult instance.</param>
        /// <param name="offset">Offset from alignment.</param>
        /// <param name="pickedPoint">Picked point.</param>
        /// <param name="status">The status code to be returned by this PromptResult instance. This value has to be one of those listed by PromptStatus.</param>
        /// <param name="stringResult">String result.</param>
        public PromptStationOffsetResult(Station value, Distance offset, Point3d pickedPoint, PromptStatus status, string stringResult) : base(status, stringResult)
        {
            Station = value;
            Offset = offset;
            PickedPoint = pickedPoint;
        }
    }
}
