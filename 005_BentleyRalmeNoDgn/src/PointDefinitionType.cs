namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// How a point definition places its point (the first 16-bit field of the native definition).
    /// </summary>
    public enum PointDefinitionType : short
    {
        ChordLength,
    }
}
