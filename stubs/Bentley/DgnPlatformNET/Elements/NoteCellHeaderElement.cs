// Stand-in for the host's note cell (Bentley.DgnPlatformNET.Elements.NoteCellHeaderElement): a note whose lines are the
// text block's, placed at the last leader point in the dimension style, with its leader, a line string through the
// points, made beside it. Neither is in a model until added.
using System.Linq;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public partial class NoteCellHeaderElement : DisplayableElement
    {
        protected internal NoteCellHeaderElement(ElementData data) : base(data) { }

        public NoteCellHeaderElement(out Element leader, TextBlock text, DimensionStyle dimensionStyle, DgnModel model, DPoint3d[] points)
            : base(new ElementData { Type = "NoteCellHeader", Level = HostRuntime.ActiveLevel })
        {
            Data.Points.Add(points[points.Length - 1]);
            Data.Values[TextData.Key] = TextData.Join(text.Text.Replace("\r\n", "\n").TrimEnd('\n').Split('\n'));
            if (dimensionStyle != null)
                Data.Values["dimstyle"] = dimensionStyle.Name;
            if (text.Style != null)
            {
                Data.SetNumber("height", text.Style.Value(TextStyleProperty.Height));
                Data.SetNumber("width", text.Style.Value(TextStyleProperty.Width));
            }
            TargetModel = model.Data;

            ElementData line = new ElementData { Type = "LineString", Level = HostRuntime.ActiveLevel };
            line.Points.AddRange(points);
            line.Values["leader"] = "1";
            leader = FromData(line);
            leader.TargetModel = model.Data;
            Leader = leader;
        }
    }
}
