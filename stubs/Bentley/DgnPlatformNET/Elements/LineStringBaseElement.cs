// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.LineStringBaseElement (an element of kind "LineStringBase" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class LineStringBaseElement : DisplayableElement
    {
        protected internal LineStringBaseElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
