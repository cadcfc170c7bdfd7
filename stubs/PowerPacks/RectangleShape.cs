// Stand-in for Microsoft.VisualBasic.PowerPacks.RectangleShape: a rectangle outline (filled with its back colour).
using System.Drawing;

namespace Microsoft.VisualBasic.PowerPacks
{
    public class RectangleShape : Shape
    {
        internal override void Draw(Graphics graphics)
        {
            var bounds = new Rectangle(Location, Size);
            if (BackColor.A > 0)
                using (var fill = new SolidBrush(BackColor)) graphics.FillRectangle(fill, bounds);
            using (var pen = new Pen(BorderColor)) graphics.DrawRectangle(pen, bounds);
        }
    }
}
