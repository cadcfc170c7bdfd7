// 198's pay-item window (linked, namespace PavementMarkingToolsCore) reads its tool's settings under 198's names;
// here they are 197's (the window size in Program.settings, the database location in the library's settings).
namespace PavementMarkingToolsCore
{
    static class Program
    {
        internal static PavementMarkingTool.AppSettings settings => PavementMarkingTool.Program.settings;
    }
}

namespace PavementMarkingToolsCore.Properties
{
    static class Settings
    {
        internal static Common.Properties.Settings Default => Common.Properties.Settings.Default;
    }
}
