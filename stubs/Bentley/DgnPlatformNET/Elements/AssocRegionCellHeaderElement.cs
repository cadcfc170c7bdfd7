// Stand-in for the host's element kind Bentley.DgnPlatformNET.Elements.AssocRegionCellHeaderElement (an element of kind
// "AssocRegionCellHeader" in the stand-in's design file): the region its points bound.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class AssocRegionCellHeaderElement : DisplayableElement
    {
        protected internal AssocRegionCellHeaderElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }
    }
}
