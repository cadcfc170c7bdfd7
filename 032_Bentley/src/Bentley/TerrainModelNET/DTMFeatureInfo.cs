namespace Bentley.TerrainModelNET
{
    /// <summary>
    /// A feature the feature enumerator hands out: its type, identifier and user tag.
    /// </summary>
    public abstract partial class DTMFeatureInfo
    {
        public abstract DTMFeatureType DtmFeatureType { get; }

        public abstract DTMFeatureId DtmFeatureId { get; }

        public abstract long DtmUserTag { get; }
    }
}
