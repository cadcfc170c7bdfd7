// Stand-in for the host's active settings (Bentley.MstnPlatformNET.Settings): the active cell's and text style's names.
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public static class Settings
    {
        /// <summary>The active text style's name.</summary>
        public static string TextStyleName
        {
            get { return ActiveSettings.TextStyleName; }
            set { ActiveSettings.TextStyleName = value ?? string.Empty; }
        }

        public static string CellName
        {
            get { return ActiveSettings.CellName; }
            set { ActiveSettings.CellName = value ?? string.Empty; }
        }
    }
}
