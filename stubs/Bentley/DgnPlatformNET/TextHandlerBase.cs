// Stand-in for the host's text element handler (Bentley.DgnPlatformNET.TextHandlerBase, the base of text and text node
// elements): makes a text element (not yet
// in a model) from a text block: its string (a text node of its lines when it has more than one), origin, the style's name, height and width, on the active level.
using System.Globalization;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class TextHandlerBase : DisplayableElement
    {
        protected internal TextHandlerBase(ElementData data) : base(data) { }

        public static TextHandlerBase CreateElement(Element template, TextBlock block)
        {
            // A block of more than one line (line breaks, or "\r\n" in its text) makes a text node of those lines.
            string[] lines = block.Text.Replace("\r\n", "\n").Split('\n');
            ElementData data = new ElementData { Type = lines.Length > 1 ? "TextNode" : "Text", Level = template?.Data.Level ?? HostRuntime.ActiveLevel };
            data.Points.Add(block.Origin);
            data.Values[TextData.Key] = TextData.Join(lines);
            if (block.Style != null)
            {
                data.Values["style"] = block.Style.Name;
                data.Values["height"] = block.Style.Value(TextStyleProperty.Height).ToString(CultureInfo.InvariantCulture);
                data.Values["width"] = block.Style.Value(TextStyleProperty.Width).ToString(CultureInfo.InvariantCulture);
            }
            Element element = Element.FromData(data);
            element.TargetModel = block.Model.Data;
            return (TextHandlerBase)element;
        }
    }
}
