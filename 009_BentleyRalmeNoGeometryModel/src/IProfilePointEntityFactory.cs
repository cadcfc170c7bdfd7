/*
 * Creates a profile point entity from a DPoint3d coordinate.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.GeometryNET;

    public interface IProfilePointEntityFactory
    {
        ProfilePointEntity CreateProfilePointEntity(DPoint3d pointElement);
    }
}
