namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>Helpers over linear elements that the geometry model imports statically.</summary>
    public static class LinearUtilities
    {
    }
}
