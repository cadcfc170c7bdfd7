/*
 * Implementers answer through AllowDrop, with a boolean, whether a drop is allowed.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IAllowDrop
    {
        bool AllowDrop();
    }
}
