// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.CellHeaderElement (an element of kind "CellHeader" in the
// stand-in's design file).
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class CellHeaderElement : DisplayableElement
    {
        protected internal CellHeaderElement(ElementData data) : base(data) { }
    }
}
