namespace Bentley.TerrainModelNET
{
    /// <summary>
    /// The pond found from a point of a DTM: whether one was found, its water elevation, depth, area and
    /// volume, and its boundary features.
    /// </summary>
    public class PondCalculation
    {
        public bool Calculated { get; internal set; }

        public double Elevation { get; internal set; }

        public double Depth { get; internal set; }

        public double Area { get; internal set; }

        public double Volume { get; internal set; }

        public DTMDynamicFeatureInfo[] PondFeatures { get; internal set; }
    }
}
