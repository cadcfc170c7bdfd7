/*
 * Creates a DTMEntity from a DTM of the terrain model library.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.TerrainModelNET;

    public interface IDTMEntityFactory
    {
        DTMEntity CreateDTMEntity(DTM dtm);
    }
}
