// Stand-in for the host's curve-to-element conversion (Bentley.DgnPlatformNET.DraftingElementSchema), for
// 009_BentleyRalmeNoGeometryModel's quick import of terrain lines: the element (made for the model, not yet in it) of a
// curve vector on the template's level: a line, line string or arc for one primitive (a shape for a closed line string),
// else a complex string or complex shape through the primitives' points.
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static class DraftingElementSchema
    {
        public static Element ToElement(DgnModel model, CurveVector curve, Element templateElement)
        {
            CurveVector.BoundaryType boundary = curve.GetBoundaryType();
            bool closed = boundary != CurveVector.BoundaryType.Open && boundary != CurveVector.BoundaryType.None;
            var points = new List<DPoint3d>();
            DEllipse3d ellipse;
            if (curve.Count == 1 && curve[0].TryGetArc(out ellipse))
                return new ArcElement(model, templateElement, ellipse);
            foreach (CurvePrimitive primitive in curve)
            {
                if (primitive.TryGetArc(out ellipse))
                {
                    points.Add(ellipse.PointAtAngle(ellipse.Start.Radians));
                    points.Add(ellipse.PointAtAngle(ellipse.Start.Radians + ellipse.Sweep.Radians));
                }
                else
                    primitive.TryGetLineString(points);
            }
            if (curve.Count == 1)
            {
                if (closed)
                    return new ShapeElement(model, templateElement, points.ToArray());
                if (points.Count == 2)
                    return new LineElement(model, templateElement, new DSegment3d(points[0], points[1]));
                return new LineStringElement(model, templateElement, points.ToArray());
            }
            var data = new ElementData { Type = closed ? "ComplexShape" : "ComplexString", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level };
            data.Points.AddRange(points);
            Element element = closed ? (Element)new ComplexShapeElement(data) : new ComplexStringElement(data);
            element.TargetModel = model.Data;
            return element;
        }
    }
}
