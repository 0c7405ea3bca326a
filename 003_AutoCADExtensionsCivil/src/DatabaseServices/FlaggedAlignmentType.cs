using System;
using Autodesk.Civil.DatabaseServices;

namespace AutoCAD.Extensions.Civil.DatabaseServices
{
    /// <summary>
    /// Available alignment types for creating a filter with AlignmentExtensions.GetAllAlignments or PickAlignment.
    /// </summary>
    [Flags]
    public enum FlaggedAlignmentType
    {

        /// <summary>
        /// Normal alignments, but not ones that represent Roads referencing alignments.
        /// </summary>
        Centerline = 1,

        /// <summary>
        /// Alignments that offset other alignments.
        /// </summary>
        Offset = 2,

        /// <summary>
        /// Alignments that are used to round corners in corridors.
        /// </summary>
        CurbReturn = 4,

        /// <summary>
        /// Alignments for utility networks.
        /// </summary>
        Utility = 8,

        /// <summary>
        /// Alignments for rail infrastrucure (but this is different from the corridor feature rail or track). 
        /// </summary>
        Rail = 16,

        /// <summary>
        /// All alignments.
        /// </summary>
        All = 31
    }
}
