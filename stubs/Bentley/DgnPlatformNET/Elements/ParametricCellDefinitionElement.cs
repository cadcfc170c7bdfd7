// Stand-in for the host's Bentley.DgnPlatformNET.Elements.ParametricCellDefinitionElement: the definition a parametric cell
// is placed from, kept in a design file under its name.
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ParametricCellDefinitionElement : Element
    {
        protected internal ParametricCellDefinitionElement(ElementData data) : base(data) { }
    }
}
