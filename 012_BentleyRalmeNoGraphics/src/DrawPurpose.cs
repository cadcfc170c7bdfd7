/*
 * Declares integer-backed enumerations that name why a draw pass runs, how costly it is, and which
 * coordinate system a view value uses; IViewContext.DrawPurpose reports the first of these.
 */
namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// The purpose of a draw operation.
    /// </summary>
    public enum DrawPurpose
        {
        /// <summary>
        /// As the zero value, this is what default(DrawPurpose) and an unset field yield.
        /// </summary>
        NotSpecified = 0,
        Update = 1,
        UpdateDynamic = 2,
        UpdateHealing = 3,
        /// <summary>
        /// Numbering skips 4, so casting 4 gives an unnamed value.
        /// </summary>
        Hilite = 5,
        Unhilite = 6,
        Created = 7,
        Deleted = 8,
        ChangedPre = 9,
        ChangedPost = 10,
        RestoredPre = 11,
        RestoredPost = 12,
        RestoredDeleted = 13,
        RestoredUndeleted = 14,
        Dynamics = 15,
        EraseBeforeHilite = 16,
        EraseBeforeModify = 17,
        GetDescr = 18,
        Animation = 19,
        RangeCalculation = 20,
        Plot = 21,
        Pick = 22,
        Flash = 23,
        /// <summary>
        /// Numbering skips 24 as well.
        /// </summary>
        TransientChanged = 25,
        CaptureGeometry = 26,
        GenerateThumbnail = 27,
        DrawFenceElement = 28,
        ForceRedraw = 29,
        FenceAccept = 30,
        CreateSymbol = 31,
        FitView = 32,
        RasterProgressiveUpdate = 33,
        XGraphicsCreate = 34,
        CaptureShadowList = 35,
        ExportVisibleEdges = 36,
        InterferenceDetection = 37,
        CutXGraphicsCreate = 38,
        ModelFacet = 39,
        Measure = 40
        }

    /// <summary>
    /// The expense of a draw operation.
    /// </summary>
    public enum DrawExpense
        {
        /// <summary>
        /// No member is 0, so default(DrawExpense) matches no name.
        /// </summary>
        Medium = 1,
        High = 2
        }

    /// <summary>
    /// Coordinate systems of a view.
    /// </summary>
    public enum CoordinateSystem
        {
        None = 0,
        Screen = 1,
        View = 2,
        Npc = 3,
        World = 4,
        Local = 5
        }
    }
