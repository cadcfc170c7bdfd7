using System;
using System.Runtime.InteropServices;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    // For complex element joining, delivering and printing.    
    public enum CurveSetComponent
    {
        /// <summary>
        /// The values start at 1; 16 was added after Line and the intermediate element, so the
        /// value order does not follow the order of the components along a curve.
        /// </summary>
        BackTaper = 1,
        BackTransition = 2,
        BackTransitionAheadSpiral = 3,
        BackTransitionTangentLine = 4,
        Curve = 5,
        AheadTransition = 6,
        AheadTransitionAheadSpiral = 7,
        AheadTransitionBackSpiral = 8,
        AheadTransitionTangentLine = 9,
        AheadTaper = 10,
        BackCurve = 11,
        AheadCurve = 12,
        Line = 13,
        IntermediateElement = 14,
        SingleSpiral = 15,
        BackTransitionIntermediateElement = 16,
        // Names the geometry model reads: by position, by curve primitive number, and its own tags.
        First = 1,
        Second = 2,
        Third = 3,
        Fifth = 5,
        Sixteenth = 16,
        CurvePrimitive_11 = 11,
        CurvePrimitive_12 = 12,
        CurvePrimitive_13 = 13,
        BackSpiral = 17,
        BackTaperToAheadSpiral = 18,
        CurveTest = 19,
        VertexCircularArcStart = 20,
        VertexCircularArcEnd = 21,
        AheadSpiral = 22,
        TransitionsCurveVectors = 23,
        BodyCurveVectors = 24,
        ProlongingCurveVectors = 25,
        LineNotchBackTransition = 26,
        LineNotchMajor = 27,
        LineToLine = 28,
        LeadingTransition = 29,
        SWarpCircular = 30,
        MainTangent = 31,
        EWarpCircular = 32,
        TrailingTransition = 33,
        IntermediateElementLine = 34,
    };

    // For curve set.
    public enum CurveSetType
    {
        /// <summary>
        /// Each value is a bit code for a sequence of S and C pieces; for example, S_C = 9 and C_S
        /// = 6.
        /// </summary>
        None = 0,
        C = 1,
        S_C = 9,
        C_S = 6,
        S_S_C = 41,
        S_C_S = 38,
        C_S_C_S = 102,
        S_C_S_C_S = 614,
        S_S_C_S = 166,
        S_C_S_S = 154,
        /// <summary>
        /// 8191 has the low 13 bits set (2^13 - 1), which is a mask covering every sequence code
        /// above.
        /// </summary>
        ANY = 8191,
        // Flags and choices the geometry model reads, above the sequence codes.
        Condensed = 8192,
        OpenConnectedChain = 16384,
        Same = 32768,
    }

    // For select control points to stack. 
    public enum PointSelectionOption
    {
        All         = 1,           // All points.
        Vertices    = 2,           // Vertices points (without endpoints).
        Ends        = 3,           // Endpoints only.
        Centroid    = 4,           // Centroid only.
        // Selections the geometry model reads.
        Beginning = 5,
        End = 6,
        Top = 7,
        Bottom = 8,
        First = 9,
        Last = 10,
        NoProfile = 11,
        CurveVertex = 12,
        Custom = 13,
        DensifyGeometry = 14,
        ExactPoints = 15,
        GivenDistanceRange = 16,
        MidPoint = 17,
        PO_IntersectionEnd = 18,
        StrokeByNumber = 19,
        StrokeByTolerance = 20,
        UseSelfAndInterpolated = 21,
        UseSelfOnly = 22,
        VerticalProject = 23,
    }

    public enum ProfileHighLowPointMode
    {
        All         = 0,         // All high and low points.
        LowOnly     = 1,         // Low points only.
        HighOnly    = 2,         // High points only.
        AllComponents = 3,       // All high and low points of every component (the geometry model reads it).
    }

    public enum ProjectionBackOption
    {
        None            = 0,        // None.
        Projection      = 1,        // Projection.
        Perpendicular   = 2,        // Perpendicular.
        // Options the geometry model reads.
        BackprojectProjectedPoints = 3,
        BackwardProjectionAllowed = 4,
        CopyLinearSystem = 5,
        ToLinear = 6,
        ToProjectionAtDistanceBeginning = 7,
    }

    // Defines the point collection that is computed by the measurement of value along a path.
    [StructLayout(LayoutKind.Sequential, Size = 136)]
    internal struct ProjectedPointsCollector
    {
        Int64 data;
    };
}
