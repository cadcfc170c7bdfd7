// Stand-in for DevComponents.DotNetBar.PanelEx: a panel with an ItemStyle; it paints the style's first back colour
// (when set), its background image and its text.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class PanelEx : Panel
    {
        public ItemStyle Style { get; } = new ItemStyle();
        public ItemStyle StyleMouseOver { get; } = new ItemStyle();
        public ItemStyle StyleMouseDown { get; } = new ItemStyle();
        public Color CanvasColor { get; set; } = SystemColors.Control;
        public eDotNetBarStyle ColorSchemeStyle { get; set; } = eDotNetBarStyle.Office2003;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!Style.BackColor1.Color.IsEmpty)
                using (Brush brush = new SolidBrush(Style.BackColor1.Color)) e.Graphics.FillRectangle(brush, ClientRectangle);
            if (Style.BackgroundImage != null) e.Graphics.DrawImage(Style.BackgroundImage, 0, Style.MarginTop);
            if (!string.IsNullOrEmpty(Text))
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor);
        }
    }
}
