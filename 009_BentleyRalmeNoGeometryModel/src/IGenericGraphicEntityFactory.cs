/*
 * Creates a GenericGraphicEntity from a GenericGeometricElement.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Geometry;

    public interface IGenericGraphicEntityFactory
    {
        GenericGraphicEntity CreateEntity(GenericGeometricElement graphicElement);
    }
}
