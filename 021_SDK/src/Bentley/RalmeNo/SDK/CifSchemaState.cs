namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// State of the CIF schemas in a DGN: none, all of one version, or of several versions.
    /// </summary>
    public enum CifSchemaState
    {
        NoSchemas = 0,
        SingleVersion = 1,
        MultipleVersions = 2,
    }
}
