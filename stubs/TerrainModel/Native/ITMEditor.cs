// Stand-in for the terrain engine's native editor (Bentley.TerrainModel.ITMEditor): an opaque native object the managed
// editor points at, with its selection states.
namespace Bentley.TerrainModel
{
    public struct ITMEditor
    {
        public enum SelectionState
        {
            None = 0,
            Selected = 1,
            Dynamics = 2,
        }
    }
}
