// Stand-in for the civil engine's quick tool buttons (Bentley.RalmeNo.UI.Controls.QuickTool and QuickToolDropDownButton;
// declared by no part), for 019's in-place actions: a tool strip button with an image and a text (its tooltip), or a
// drop-down button holding the child actions' items; images at the system's small icon size.
using System.Drawing;
using System.Windows.Forms;

namespace Bentley.RalmeNo.UI.Controls
{
    public class QuickTool : ToolStripButton
    {
        public QuickTool(Image image, string text)
            : base(text, image)
        {
            DisplayStyle = ToolStripItemDisplayStyle.Image;
            ToolTipText = text;
        }

        public static Size GetImageSizeToUse()
        {
            return SystemInformation.SmallIconSize;
        }
    }

    public class QuickToolDropDownButton : ToolStripDropDownButton
    {
        public QuickToolDropDownButton(Image image, string text, ToolStripItem[] items)
            : base(text, image, items)
        {
            DisplayStyle = ToolStripItemDisplayStyle.Image;
            ToolTipText = text;
        }
    }
}
