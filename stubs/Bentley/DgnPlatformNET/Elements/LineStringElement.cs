// Stand-in for the host's line string element (Bentley.DgnPlatformNET.Elements.LineStringElement): an open chain of points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    /// <summary>
    /// Keeps only a template's level, whereas the host copies all its symbology.
    /// </summary>
    public class LineStringElement : DisplayableElement
    {
        protected internal LineStringElement(ElementData data) : base(data) { }

        public LineStringElement(DgnModel dgnModel, Element templateElement, DPoint3d[] points)
            : base(new ElementData { Type = "LineString", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            Data.Points.AddRange(points);
            TargetModel = dgnModel.Data;
        }

        public CurveVector GetCurveVector()
        {
            return new CurveVector { CurvePrimitive.CreateLineString(Data.Points) };
        }
    }
}
