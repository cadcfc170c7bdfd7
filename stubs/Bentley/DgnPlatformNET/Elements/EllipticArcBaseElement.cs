// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.EllipticArcBaseElement (an element of kind "EllipticArcBase" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class EllipticArcBaseElement : DisplayableElement
    {
        protected internal EllipticArcBaseElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
