/*
 * Shares its values with SlopeDefinitionMethod: Crossfall is 0 and VerticalOffset is 1.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum SlopeOffsetDefinitionMethod
    {
        Crossfall = 0,
        VerticalOffset = 1,
    }
}
