// Stand-in host key-in "point absolute x,y[,z]" (master units): hands a data button at that point to the active tool.
using System.Globalization;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

namespace Bentley.Host.Keyins
{
    internal static class PointKeyins
    {
        [HostKeyin("point absolute")]
        private static void Absolute(string unparsed)
        {
            DgnElementSetTool tool = HostRuntime.ActiveTool as DgnElementSetTool;
            if (tool == null) { HostRuntime.Print("Data point: no active tool"); return; }
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            double[] xyz = unparsed.Trim().Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
            tool.DataButton(new DgnButtonEvent { Point = new DPoint3d(xyz[0] * uor, xyz[1] * uor, (xyz.Length > 2 ? xyz[2] : 0) * uor) });
        }
    }
}
