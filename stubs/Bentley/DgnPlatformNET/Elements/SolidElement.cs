// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.SolidElement (an element of kind "Solid" in the
// stand-in's design file, which keeps no solid geometry: its query finds no primitive).
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class SolidElement : DisplayableElement
    {
        protected internal SolidElement(ElementData data) : base(data) { }

        public SolidPrimitiveQuery AsSolidPrimitiveQuery()
        {
            return new SolidPrimitiveQuery(this);
        }

        public SolidPrimitive GetSolidPrimitive()
        {
            return AsSolidPrimitiveQuery().GetSolidPrimitive();
        }
    }
}
