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
            Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents primitive = HostRuntime.ActiveTool as Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents;
            Bentley.Interop.MicroStationDGN.ILocateCommandEvents locate = HostRuntime.ActiveTool as Bentley.Interop.MicroStationDGN.ILocateCommandEvents;
            if (locate != null)
            {
                // A locate command (COM): the element at the point, of the criteria's types, is offered to the command.
                double[] at = unparsed.Trim().Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
                var located = new Bentley.Interop.MicroStationDGN.Point3d { X = at[0], Y = at[1], Z = at.Length > 2 ? at[2] : 0 };
                var locateView = new Bentley.Host.Com.ViewObject(1);
                var found = new Bentley.Host.Com.CommandStateObject().LocateElement(ref located, locateView, true) as Bentley.Interop.MicroStationDGN.Element;
                var criteria = Bentley.Interop.MicroStationDGN.CommandStateLocate.ActiveCriteria;
                bool accepted = false;
                if (found != null && (criteria == null || criteria.Accepts(found.Type)))
                    locate.LocateFilter(found, ref located, ref accepted);
                if (accepted)
                    locate.Accept(found, ref located, locateView);
                else
                    locate.LocateFailed();
                return;
            }
            DgnElementSetTool tool = HostRuntime.ActiveTool as DgnElementSetTool;
            if (tool == null && primitive == null) { HostRuntime.Print("Data point: no active tool"); return; }
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            double[] xyz = unparsed.Trim().Split(',').Select(w => double.Parse(w, CultureInfo.InvariantCulture)).ToArray();
            if (primitive != null)
            {
                // A primitive command (COM) works in master units: the cursor moves to the point, then the data point.
                var point = new Bentley.Interop.MicroStationDGN.Point3d { X = xyz[0], Y = xyz[1], Z = xyz.Length > 2 ? xyz[2] : 0 };
                var view = new Bentley.Host.Com.ViewObject(1);
                primitive.Dynamics(ref point, view, Bentley.Interop.MicroStationDGN.MsdDrawingMode.Temporary);
                primitive.DataPoint(ref point, view);
                return;
            }
            tool.DataButton(new DgnButtonEvent { Point = new DPoint3d(xyz[0] * uor, xyz[1] * uor, (xyz.Length > 2 ? xyz[2] : 0) * uor) });
        }
    }
}
