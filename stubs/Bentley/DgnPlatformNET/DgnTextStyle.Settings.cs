// Stand-in for the host's text style (Bentley.DgnPlatformNET.DgnTextStyle.GetSettings), for 197_PavementMarkingTool:
// the active text settings of the file, the active style's values when the file holds it, else an unnamed style of
// height and width 1.
namespace Bentley.DgnPlatformNET
{
    public partial class DgnTextStyle
    {
        public static DgnTextStyle GetSettings(DgnFile file)
        {
            DgnTextStyle active = GetByName(Bentley.MstnPlatformNET.Settings.TextStyleName, file);
            return active == null ? new DgnTextStyle(string.Empty, "1;1") : active;
        }
    }
}
