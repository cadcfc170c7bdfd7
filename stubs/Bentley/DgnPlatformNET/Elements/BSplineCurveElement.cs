// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.BSplineCurveElement (an element of kind "BSplineCurve" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class BSplineCurveElement : DisplayableElement
    {
        protected internal BSplineCurveElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
