// Stand-in for the host's level code (Bentley.DgnPlatformNET.LevelCode): the user-facing number of a level, cast to and
// from int.
namespace Bentley.DgnPlatformNET
{
    public enum LevelCode
    {
    }
}
