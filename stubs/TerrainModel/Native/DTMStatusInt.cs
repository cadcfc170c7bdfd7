// Stand-in for the terrain engine's native DTMStatusInt (Bentley.TerrainModel.DTMStatusInt).
namespace Bentley.TerrainModel
{
    public enum DTMStatusInt
    {
        Success = 0,
        Error = 1,
    }
}
