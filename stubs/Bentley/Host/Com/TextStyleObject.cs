// Stand-in for the host's COM text style objects: a design file's text style (kept in the file's properties as
// "TextStyle:<name>" = "<height>;<width>;<underlined>", made with the host key-in "textstyle create"), copied into the
// object, so that a style set on the active settings or on a text element carries its own height, width, spacing and
// justifications.
using System.Globalization;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class TextStyleObject : TextStyle, global::MicroStationDGN.TextStyle
    {
        internal const string Prefix = "TextStyle:";

        internal TextStyleObject(string name, double height, double width)
        {
            Name = name;
            Height = height;
            Width = width;
            NodeLineSpacing = height / 2;
        }

        /// <summary>The design file's style of that name, or null.</summary>
        internal static TextStyleObject Of(DesignData design, string name)
        {
            string stored;
            if (design == null || name == null || !design.Properties.TryGetValue(Prefix + name, out stored))
                return null;
            string[] parts = stored.Split(';');
            return new TextStyleObject(name, double.Parse(parts[0], CultureInfo.InvariantCulture), double.Parse(parts[1], CultureInfo.InvariantCulture));
        }

        internal TextStyleObject Copy()
        {
            return new TextStyleObject(Name, Height, Width) { NodeLineSpacing = NodeLineSpacing, Justification = Justification, NodeJustification = NodeJustification, Font = Font, IsBold = IsBold, IsItalic = IsItalic, NodeLineLength = NodeLineLength };
        }

        public string Name { get; }
        public double Height { get; set; }
        public double Width { get; set; }
        public double NodeLineSpacing { get; set; }
        public MsdTextJustification Justification { get; set; } = MsdTextJustification.msdTextJustificationLeftBottom;
        public MsdTextJustification NodeJustification { get; set; } = MsdTextJustification.msdTextJustificationLeftTop;
        public Font Font { get; set; }
        public bool IsBold { get; set; }
        public bool IsItalic { get; set; }
        public int NodeLineLength { get; set; }
    }
}
