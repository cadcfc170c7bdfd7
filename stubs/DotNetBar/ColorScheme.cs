// Stand-in for DevComponents.DotNetBar.ColorScheme: the colours a Bar paints its dock site, menus and items with,
// and the predefined scheme they start from (kept; the stand-in's bar paints its dock-site colour).
using System.Drawing;

namespace DevComponents.DotNetBar
{
    public class ColorScheme
    {
        public ePredefinedColorScheme PredefinedColorScheme { get; set; } = ePredefinedColorScheme.Blue2003;
        public Color DockSiteBackColor { get; set; } = SystemColors.Control;
        public Color DockSiteBackColor2 { get; set; } = SystemColors.Control;
        public int DockSiteBackColorGradientAngle { get; set; }
        public Color ItemExpandedBackground { get; set; }
        public Color ItemExpandedBackground2 { get; set; }
        public Color ItemExpandedBorder { get; set; }
        public Color ItemHotBorder { get; set; }
        public Color ItemPressedBorder { get; set; }
        public Color ItemSeparator { get; set; }
        public Color MenuBackground { get; set; }
        public Color MenuBorder { get; set; }
        public Color MenuSide { get; set; }
        public Color MenuSide2 { get; set; }

        /// <summary>Raised by Refresh: the bar repaints with the scheme's colours.</summary>
        internal event System.EventHandler Refreshed;

        public void Refresh()
        {
            Refreshed?.Invoke(this, System.EventArgs.Empty);
        }
    }
}
