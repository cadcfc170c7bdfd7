namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Where a CIF schema is kept: in the DGN itself or outside it.
    /// </summary>
    public enum SchemaStorage
    {
        Internal = 0,
        External = 1,
    }
}
