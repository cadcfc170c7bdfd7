namespace Bentley.RalmeNo.TerrainModel
{
    /// <summary>
    /// What the terrain engine reports when it renumbers a feature: its previous and new ids, its number and its user
    /// tag. The module class holds the arguments for the native callback in a GC handle.
    /// </summary>
    public class DTMFeatureIDCallbackArgs
    {
        public long PreviousId { get; set; }
        public long NewId { get; set; }
        public int FeatureNumber { get; set; }
        public long UserTag { get; set; }
    }
}
