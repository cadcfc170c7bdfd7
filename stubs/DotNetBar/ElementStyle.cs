// Stand-in for DevComponents.DotNetBar.ElementStyle: the look of a GroupPanel or LabelX background (colours, border
// sides and widths, corners, text alignment and colour-scheme part, a style class name).
using System.Drawing;

namespace DevComponents.DotNetBar
{
    public class ElementStyle
    {
        public string Class { get; set; } = "";
        public Color BackColor { get; set; } = Color.Empty;
        public Color BackColor2 { get; set; } = Color.Empty;
        public int BackColorGradientAngle { get; set; }
        public Color BorderColor { get; set; } = Color.Empty;
        public eStyleBorderType BorderTop { get; set; }
        public eStyleBorderType BorderBottom { get; set; }
        public eStyleBorderType BorderLeft { get; set; }
        public eStyleBorderType BorderRight { get; set; }
        public int BorderTopWidth { get; set; }
        public int BorderBottomWidth { get; set; }
        public int BorderLeftWidth { get; set; }
        public int BorderRightWidth { get; set; }
        public int CornerDiameter { get; set; }
        public eCornerType CornerType { get; set; } = eCornerType.Square;
        public eStyleTextAlignment TextAlignment { get; set; } = eStyleTextAlignment.Near;
        public eStyleTextAlignment TextLineAlignment { get; set; } = eStyleTextAlignment.Center;
        public eColorSchemePart TextColorSchemePart { get; set; } = eColorSchemePart.None;
    }
}
