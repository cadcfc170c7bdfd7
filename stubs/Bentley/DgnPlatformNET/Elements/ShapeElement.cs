// Stand-in for the host's shape element (Bentley.DgnPlatformNET.Elements.ShapeElement): a closed line string, made for
// a model from its vertices (UORs) and added with AddToModel; an area pattern or a solid fill kept in its values.
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public class ShapeElement : DisplayableElement
    {
        protected internal ShapeElement(ElementData data) : base(data) { }

        public CurveVector GetCurveVector()
        {
            return PointsCurve(Data);
        }

        public ShapeElement(DgnModel dgnModel, Element templateElement, DPoint3d[] points)
            : base(new ElementData { Type = "Shape", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level })
        {
            Data.Points.AddRange(points);
            TargetModel = dgnModel.Data;
        }

        /// <summary>Hatches the shape with the pattern cell at the pattern's scale (its "pattern" value: cell;scale).</summary>
        public StatusInt AddPattern(PatternParams pattern, DwgHatchDefLine[] hatchDefLines, int index)
        {
            Data.Values["pattern"] = pattern.CellName + ";" + pattern.Scale.ToString("R", System.Globalization.CultureInfo.InvariantCulture);
            return StatusInt.Success;
        }

        /// <summary>Fills the shape with the colour (its "fill" value; "fillcolor" the colour).</summary>
        public StatusInt AddSolidFill(uint fillColor, bool alwaysFilled)
        {
            Data.Values["fill"] = "1";
            Data.Values["fillcolor"] = fillColor.ToString(System.Globalization.CultureInfo.InvariantCulture);
            return StatusInt.Success;
        }
    }
}
