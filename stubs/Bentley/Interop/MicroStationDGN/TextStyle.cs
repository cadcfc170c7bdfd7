// Stand-in for the host's COM text style (Bentley.Interop.MicroStationDGN.TextStyle): a text style of the design file
// (made with the host key-in "textstyle create"), or the style of one text element or of the active settings;
// Bentley.Host.Com.TextStyleObject implements it.
namespace Bentley.Interop.MicroStationDGN
{
    public interface TextStyle
    {
        string Name { get; }
        /// <summary>Text height and width in master units.</summary>
        double Height { get; set; }
        double Width { get; set; }
        /// <summary>Spacing between the lines of a text node, in master units.</summary>
        double NodeLineSpacing { get; set; }
        MsdTextJustification Justification { get; set; }
        MsdTextJustification NodeJustification { get; set; }
        /// <summary>The style's font (null: the host's default font).</summary>
        Font Font { get; set; }
        bool IsBold { get; set; }
        bool IsItalic { get; set; }
        int NodeLineLength { get; set; }
    }
}
