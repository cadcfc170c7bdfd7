// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.GroupedHoleElement (an element of kind "GroupedHole" in the
// stand-in's design file): its curve vector runs through its points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class GroupedHoleElement : DisplayableElement
    {
        protected internal GroupedHoleElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
