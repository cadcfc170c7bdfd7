// Stand-in for the host's text node element (Bentley.DgnPlatformNET.Elements.TextNodeElement): an element of type
// "TextNode" whose lines are its "text" value.
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class TextNodeElement : TextHandlerBase
    {
        protected internal TextNodeElement(ElementData data) : base(data) { }
    }
}
