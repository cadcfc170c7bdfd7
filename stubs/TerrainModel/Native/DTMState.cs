// Stand-in for the terrain engine's native DTMState (Bentley.TerrainModel.DTMState).
namespace Bentley.TerrainModel
{
    public enum DTMState
    {
        Data = 0,
        Tin = 1,
        TinError = 2,
        Invalid = 3,
    }
}
