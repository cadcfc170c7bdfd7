namespace Bentley.RalmeNo.TerrainModel
{
    /// <summary>Called for each renumbered feature; the module class holds it for the native callback in a GC handle.</summary>
    public delegate int DTMFeatureIDCallbackDelegate(DTMFeatureIDCallbackArgs args);
}
