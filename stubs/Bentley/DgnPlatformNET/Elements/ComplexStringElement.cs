// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.ComplexStringElement (an element of kind "ComplexString" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ComplexStringElement : DisplayableElement
    {
        protected internal ComplexStringElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
