// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.ExtendedElementElement (an element of kind "ExtendedElement" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ExtendedElementElement : DisplayableElement
    {
        protected internal ExtendedElementElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
