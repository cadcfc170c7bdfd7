// The tool's static helpers that PavementMarking.cs imports (using static Common.Utilities.Utility).
namespace Common.Utilities
{
    public static class Utility
    {
    }
}
