// Stand-in for the host's complex shape element (Bentley.DgnPlatformNET.Elements.ComplexShapeElement): a closed chain
// of line strings and arcs, made for a model component by component. The element keeps its components' kinds
// ("components", e.g. "LineString,Arc") and their points in order (an arc by its start and end points).
using System;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ComplexShapeElement : DisplayableElement
    {
        protected internal ComplexShapeElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }

        public ComplexShapeElement(DgnModel dgnModel, Element templateElement)
            : base(new ElementData { Type = "ComplexShape", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            TargetModel = dgnModel.Data;
        }

        public StatusInt AddComponentElement(Element element)
        {
            ElementData component = element.Data;
            if (component.Type == "Arc")
            {
                double rotation = component.Number("Rotation") * Math.PI / 180;
                DVector3d axis0 = new DVector3d(Math.Cos(rotation), Math.Sin(rotation), 0) * component.Number("Radius1");
                DVector3d axis90 = new DVector3d(-Math.Sin(rotation), Math.Cos(rotation), 0) * component.Number("Radius2");
                DEllipse3d ellipse = new DEllipse3d(component.Points[0], axis0, axis90, Angle.FromDegrees(component.Number("Start")), Angle.FromDegrees(component.Number("Sweep")));
                Data.Points.Add(ellipse.PointAtAngle(ellipse.Start.Radians));
                Data.Points.Add(ellipse.PointAtAngle(ellipse.Start.Radians + ellipse.Sweep.Radians));
            }
            else
                Data.Points.AddRange(component.Points);
            string components;
            Data.Values["components"] = Data.Values.TryGetValue("components", out components) ? components + "," + component.Type : component.Type;
            return StatusInt.Success;
        }
    }
}
