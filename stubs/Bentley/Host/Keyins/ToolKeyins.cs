// Stand-in host key-in "reset": hands a reset button event to the active tool.
using Bentley.DgnPlatformNET;

namespace Bentley.Host.Keyins
{
    internal static class ToolKeyins
    {
        [HostKeyin("reset")]
        private static void Reset(string unparsed)
        {
            Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents primitive = HostRuntime.ActiveTool as Bentley.Interop.MicroStationDGN.IPrimitiveCommandEvents;
            if (primitive != null) { primitive.Reset(); return; }
            Bentley.Interop.MicroStationDGN.ILocateCommandEvents locate = HostRuntime.ActiveTool as Bentley.Interop.MicroStationDGN.ILocateCommandEvents;
            if (locate != null) { locate.LocateReset(); return; }
            DgnElementSetTool tool = HostRuntime.ActiveTool as DgnElementSetTool;
            if (tool == null) { HostRuntime.Print("Reset: no active tool"); return; }
            tool.Reset(new DgnButtonEvent());
        }
    }
}
