/*
 * Three visibility states with explicit integer values from zero to two.
 */
namespace Bentley.TerrainModelNET
{
    public enum VisibilityType
        {
        Visible =0, 
        Invisible = 1,
        Partial = 2,
        }
}
