// Stand-in for members of the host's COM element interfaces that 197_PavementMarkingTool's stripe label calls: the
// by-value property setters the interop has beside the by-reference ones (let_Level, let_LineStyle, let_TextStyle),
// a text element's Transform (its points, master units), and the dimension and text style collections enumerated.
// Internal, as the interfaces they extend.
using System.Collections.Generic;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    internal static class ElementMembersLabelStripe
    {
        extension(_Element element)
        {
            public void let_Level(Level Level) { element.Level = Level; }
            public void let_LineStyle(LineStyle LineStyle) { element.LineStyle = LineStyle; }
        }

        extension(TextElement text)
        {
            public void let_TextStyle(TextStyle TextStyle) { text.TextStyle = TextStyle; }
            public void Transform(ref Transform3d Transform3d) { ((Element)text).Transform(ref Transform3d); }
        }

        extension(DimensionStyles styles)
        {
            public IEnumerator<DimensionStyle> GetEnumerator() { return ((DimensionStylesObject)styles).All().GetEnumerator(); }
        }

        extension(TextStyles styles)
        {
            public IEnumerator<TextStyle> GetEnumerator() { return ((TextStylesObject)styles).All().GetEnumerator(); }
        }
    }
}
