/*
 * Three ways to create a SolidEntity: from a solid element, from a name and an existing solid, or
 * unnamed from a holder element.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Geometry;
    using Bentley.GeometryNET;

    public interface ISolidEntityFactory
    {
        SolidEntity CreateSolidEntity(SolidElement solid);

        SolidEntity CreateNamedSolidEntity(string name, SolidEntity existingSolid);

        SolidEntity CreateUnNamedSolidEntity(SolidElement holder);
    }
}
