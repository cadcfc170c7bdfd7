// Stand-in for the host's line element (Bentley.DgnPlatformNET.Elements.LineElement): two points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class LineElement : Element
    {
        protected internal LineElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return new CurveVector { CurvePrimitive.CreateLineString(Data.Points) };
        }
    }
}
