// Stand-in for the host's active settings (Bentley.MstnPlatformNET.Settings): the active cell's name.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public static class Settings
    {
        public static string CellName
        {
            get { return ActiveSettings.CellName; }
            set { ActiveSettings.CellName = value ?? string.Empty; }
        }
    }
}
