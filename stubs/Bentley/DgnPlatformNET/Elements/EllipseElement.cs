// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.EllipseElement (an element of kind "Ellipse" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class EllipseElement : DisplayableElement
    {
        protected internal EllipseElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
