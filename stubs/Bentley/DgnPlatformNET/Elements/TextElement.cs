// Stand-in for the host's text element (Bentley.DgnPlatformNET.Elements.TextElement): an element of type "Text" whose
// string is its "text" value.
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class TextElement : TextHandlerBase
    {
        protected internal TextElement(ElementData data) : base(data) { }
    }
}
