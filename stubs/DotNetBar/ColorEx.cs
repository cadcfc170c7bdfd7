// Stand-in for DevComponents.DotNetBar.ColorEx: a style colour, given directly or by a part of the colour scheme.
using System.Drawing;

namespace DevComponents.DotNetBar
{
    public class ColorEx
    {
        public Color Color { get; set; } = Color.Empty;
        public eColorSchemePart ColorSchemePart { get; set; } = eColorSchemePart.None;
    }
}
