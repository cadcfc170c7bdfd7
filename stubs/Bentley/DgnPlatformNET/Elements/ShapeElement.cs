// Stand-in for the host's shape element (Bentley.DgnPlatformNET.Elements.ShapeElement): a closed line string, made for
// a model from its vertices (UORs) and added with AddToModel.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ShapeElement : Element
    {
        protected internal ShapeElement(ElementData data) : base(data) { }

        public ShapeElement(DgnModel dgnModel, Element templateElement, DPoint3d[] points)
            : base(new ElementData { Type = "Shape", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            Data.Points.AddRange(points);
            TargetModel = dgnModel.Data;
        }
    }
}
