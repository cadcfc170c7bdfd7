/*
 * Error codes spaced in steps of 100, from NoError at 0 to CorridorAdditionFailed at 2000, so each
 * code is 100 times its position in the list; for example, TinError is the fifth after NoError and
 * so has the value 500. A zero value means no error.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum DTMError
    {
        NoError = 0,
        OpenVoid = 100,
        OpenHole = 200,
        KnotDetected = 300,
        TriangulationFailed = 400,
        TinError = 500,
        MergeAppendError = 600,
        VoidIslandIntersect = 700,
        NoElementsFound = 800,
        NoPointElementsFound = 900,
        NoLinearElementsFound = 1000,
        InterpolationFailed = 1100,
        ImportFailed = 1200,
        DuplicateBoundaryDetected = 1300,
        UnSpecifiedError = 1400,
        ClosedHullLineFound = 1500,
        OpenHullFound = 1600,
        ClippingElementMustBeClosed = 1700,
        SourceFileNotFound = 1800,
        MeshAdditionFailed = 1900,
        CorridorAdditionFailed = 2000,
    }
}
