// Stand-in for the host's line element (Bentley.DgnPlatformNET.Elements.LineElement): two points.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class LineElement : DisplayableElement
    {
        protected internal LineElement(ElementData data) : base(data) { }

        /// <summary>A line (not yet in the model) between the segment's end points, on the template's level or the active one.</summary>
        public LineElement(DgnModel model, Element template, DSegment3d segment)
            : base(new ElementData { Type = "Line", Level = template?.Data.Level ?? HostRuntime.ActiveLevel })
        {
            Data.Points.Add(segment.StartPoint);
            Data.Points.Add(segment.EndPoint);
            TargetModel = model.Data;
        }

        public CurveVector GetCurveVector()
        {
            return new CurveVector { CurvePrimitive.CreateLineString(Data.Points) };
        }
    }
}
