// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.CurveElement (an element of kind "Curve" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class CurveElement : DisplayableElement
    {
        protected internal CurveElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
