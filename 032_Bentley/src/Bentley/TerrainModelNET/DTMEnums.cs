namespace Bentley.TerrainModelNET
{
    using System;

    /// <summary>
    /// Kinds of DTM feature. Cast straight to and from the native DTMFeatureType, so both keep the same
    /// names and values.
    /// </summary>
    public enum DTMFeatureType
    {
        None = 0,
        Spot = 1,
        RandomSpots = 2,
        GroupSpots = 3,
        Breakline = 4,
        BreakLine = 4,
        SoftBreakline = 5,
        SoftBreakLine = 5,
        GraphicBreak = 6,
        RandomBreakLine = 7,
        ContourLine = 8,
        Void = 9,
        VoidLine = 10,
        VoidLine2 = 11,
        VoidSoftLine = 12,
        BreakVoid = 13,
        DrapeVoid = 14,
        Island = 15,
        IslandLine = 16,
        Hole = 17,
        HoleLine = 18,
        Hull = 19,
        HullLine = 20,
        DrapeHull = 21,
        DynamicHull = 22,
        DrapeBoundary = 23,
        ProjectionBoundary = 24,
        Region = 25,
        TinLine = 26,
        TriangleEdge = 27,
        SlopeToe = 28,
        SideslopeLimit = 29,
        RidgeSoft = 30,
        QuickString = 31,
        EXT_BuildSoft = 32,
    }

    /// <summary>
    /// How the triangulation treats long edges on the hull (passed to native code as an int).
    /// </summary>
    public enum DTMEdgeOption
    {
        NoRemove = 1,
        RemoveMaxSide = 2,
        BreaklinesAndTriangles = 3,
        Longest = 4,
        DTMEdgeOptionByTriangleMax = 5,
    }

    /// <summary>
    /// Parts of the underlying memory structure PurgeDTM releases (passed to native code as flags).
    /// </summary>
    [Flags]
    public enum DTMPurgeFlags
    {
        None = 0,
        DeletedFeatures = 1,
        DeletedPoints = 2,
        All = DeletedFeatures | DeletedPoints,
    }

    /// <summary>
    /// Kinds of feature computed from the triangulation and handed to browsing delegates.
    /// </summary>
    public enum DTMDynamicFeatureType
    {
        Triangle = 1,
        TriangleEdge = 2,
        Ridge = 3,
        DrainageSag = 4,
        DrainagePond = 5,
        AscentTrace = 6,
        DescentTrace = 7,
        /// <summary> A pond's boundary line, among the features a pond calculation hands back. </summary>
        RandomBreakLine = 8,
    }

    /// <summary>
    /// State of a DTM. Cast straight from the native DTMState, so both keep the same values.
    /// </summary>
    public enum DtmState
    {
        Data = 0,
        Tin = 1,
        TinError = 2,
        Invalid = 3,
    }

    /// <summary>
    /// Where a draped point fell on the DTM.
    /// </summary>
    public enum DTMDrapedPointCode
    {
        External = 0,
        Triangle = 1,
        Void = 2,
        PointOrSide = 3,
        InVoid = 4,
        OverVoidArea = 5,
        Outside = 6,
        OutsideDTM = 7,
        OutOfCoverage = 8,
    }

    /// <summary>
    /// Where a point of a draped line fell on the DTM.
    /// </summary>
    public enum DTMDrapedLinearElementPointCode
    {
        External = 0,
        Triangle = 1,
        Void = 2,
        PointOrSide = 3,
    }
}
