// Stand-in for the terrain engine's native DTMAccessMode (Bentley.TerrainModel.DTMAccessMode).
namespace Bentley.TerrainModel
{
    public enum DTMAccessMode
    {
        Readonly = 0,
        Writable = 1,
    }
}
