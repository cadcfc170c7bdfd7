// Stand-in for the host's chain header element (Bentley.DgnPlatformNET.Elements.ChainHeaderElement): an element made of
// chained curve elements (the base of complex strings and shapes in the host).
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ChainHeaderElement : DisplayableElement
    {
        protected internal ChainHeaderElement(ElementData data) : base(data) { }
    }
}
