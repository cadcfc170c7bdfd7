/*
 * Ranges that IDTMSource implementers report through UserTagRange, one per kind of feature source.
 * Most are spaced 10,000,000 apart, from 10,000,000 to 160,000,000. The enum is backed by long,
 * the same type as the UserTag of IDTMSource.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum DTMFeatureUserTagRange : long
    {
        DTMFeaturesFromSurvey = 10000000,
        DTMFeaturesFromElementsRule = 20000000,
        DTMFeaturesFromGraphics = 30000000,
        DTMFeaturesFromPointClouds = 40000000,
        DTMFeaturesFromInterpolation = 50000000,
        DTMMeshSurfaceEntity = 60000000,
        DTMFeatureFromFile = 70000000,
        /// <summary>
        /// The only negative value; its magnitude equals the 50,000,000 of
        /// DTMFeaturesFromInterpolation.
        /// </summary>
        DTMVoidsAndIslands = -50000000,
        DTMFeaturesFromComplex = 80000000,
        DTMFeaturesFromDelta = 90000000,
        DTMFeaturesFromClipping = 100000000,
        DTMFeaturesFromCorridor = 110000000,

        // internal only, but here to maintain uniqueness
        DTMInterpolationCoOrdinates = 120000000,
        DTMFeaturesFromSelectionSet = 130000000,
        DTMFeaturesFromFlowModelComponent = 140000000,
        DTMFeaturesFromBoolean = 150000000,
        DTMFeaturesEditor = 160000000,
    }
}
