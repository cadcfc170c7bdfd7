namespace Bentley.TerrainModelNET
{
    /// <summary>
    /// The identifier that names no feature (the geometry model's rules store it as "-9898989898").
    /// </summary>
    public static class DTMFeatureIdNull
    {
        private const long NullFeatureId = -9898989898;

        extension(DTMFeatureId)
        {
            public static DTMFeatureId NullId => new DTMFeatureId(NullFeatureId);
        }

        extension(DTMFeatureId id)
        {
            public bool IsNullId => id.Id == NullFeatureId;
        }
    }
}
