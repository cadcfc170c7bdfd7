// Stand-in for Microsoft.VisualBasic.PowerPacks.Shape: a shape drawn on its ShapeContainer (outline colour, fill,
// place and size in the container); changing it redraws the container.
using System.Drawing;

namespace Microsoft.VisualBasic.PowerPacks
{
    public abstract class Shape
    {
        private Color borderColor = SystemColors.ControlText;
        private Color backColor = Color.Transparent;
        private Point location;
        private Size size;

        public string Name { get; set; } = "";
        public ShapeContainer Parent { get; internal set; }
        public Color BorderColor { get => borderColor; set { borderColor = value; Parent?.Invalidate(); } }
        public Color BackColor { get => backColor; set { backColor = value; Parent?.Invalidate(); } }
        public Point Location { get => location; set { location = value; Parent?.Invalidate(); } }
        public Size Size { get => size; set { size = value; Parent?.Invalidate(); } }

        internal abstract void Draw(Graphics graphics);
    }
}
