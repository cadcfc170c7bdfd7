// Stand-in for the host's text block (Bentley.DgnPlatformNET.TextBlock): the text, origin (storage units) and style a
// text element is made from.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public partial class TextBlock
    {
        public TextBlock(DgnTextStyle style, DgnModel model)
        {
            Style = style;
            Model = model;
        }

        internal DgnTextStyle Style { get; }
        internal DgnModel Model { get; }
        internal DPoint3d Origin { get; private set; }
        internal string Text { get; private set; } = string.Empty;

        public void SetUserOrigin(DPoint3d origin) { Origin = origin; }

        /// <summary>The rotation of the text (kept with the block).</summary>
        internal DMatrix3d Orientation { get; private set; } = DMatrix3d.Identity;

        public void SetOrientation(DMatrix3d orientation) { Orientation = orientation; }

        public void AppendText(string text) { Text += text; }

        /// <summary>Ends the line; text appended after it starts a new line (the block becomes a text node).</summary>
        public void AppendLineBreak() { Text += "\n"; }
    }
}
