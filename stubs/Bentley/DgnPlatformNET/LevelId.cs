// Stand-in for the host's level id (Bentley.DgnPlatformNET.LevelId): the number of a level in its file.
namespace Bentley.DgnPlatformNET
{
    public struct LevelId
    {
        internal LevelId(int id)
        {
            Value = id;
        }

        internal int Value { get; }
    }
}
