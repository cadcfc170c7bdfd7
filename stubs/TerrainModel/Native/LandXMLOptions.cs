// Stand-in for the terrain engine's native LandXMLOptions (Bentley.TerrainModel.LandXMLOptions): what a file brings, triangles,
// features or both. The managed enum of the same name is cast to and from it, so both keep the same values.
namespace Bentley.TerrainModel
{
    [System.Flags]
    public enum LandXMLOptions
    {
        Triangles = 1,
        Features = 2,
        Both = Triangles | Features,
    }
}
