// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.ParametricCellElement (an element of kind "ParametricCell" in the
// stand-in's design file).
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ParametricCellElement : DisplayableElement
    {
        protected internal ParametricCellElement(ElementData data) : base(data) { }
    }
}
