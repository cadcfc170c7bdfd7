/*
 * AddGeometryTag returns an IGeometryTagWriter, which lets calls be chained before GetTagString.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public interface IGeometryTagWriter
    {
        IGeometryTagWriter AddGeometryTag(string geometryTag, int geometryIndex);

        string GetTagString();
    }
}
