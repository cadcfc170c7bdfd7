// Stand-in for the host's fence (Bentley.DgnPlatformNET.FenceManager): DefineByElement makes the fence of a closed
// element (a shape, a closed line string, or a full ellipse); other elements are refused.
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public static partial class FenceManager
    {
        public static StatusInt DefineByElement(Element element, Viewport viewport)
        {
            ElementData data = element.Data;
            bool closedLineString = data.Type == "LineString" && data.Points.Count > 3 && data.Points[0].Distance(data.Points.Last()) == 0;
            bool fullArc = data.Type == "Arc" && data.Number("Sweep") >= 360;
            if (data.Type != "Shape" && !closedLineString && !fullArc)
                return StatusInt.Error;
            ElementData fence = new ElementData { Type = fullArc ? "Arc" : "Shape", Level = data.Level };
            fence.Points.AddRange(data.Points);
            foreach (var value in data.Values)
                fence.Values[value.Key] = value.Value;
            ActiveSettings.Fence = fence;
            HostRuntime.Print("Fence defined by " + data.Type + " " + data.Id);
            return StatusInt.Success;
        }
    }
}
