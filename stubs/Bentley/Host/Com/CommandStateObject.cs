// Stand-in for the host's COM command state (Bentley.Interop.MicroStationDGN.CommandState): starting the default
// command ends the active tool.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class CommandStateObject : CommandState, global::MicroStationDGN.CommandState
    {
        public View LastView
        {
            // This stub always gives view 1, unlike MicroStation, whose LastView is the view where
            // the last data point was entered.
            get { return new ViewObject(1); }
        }

        View CommandState.LastView()
        {
            return LastView;
        }

        public void StartDefaultCommand()
        {
            if (HostRuntime.ActiveTool != null)
                HostRuntime.Print("Tool exited: " + HostRuntime.ActiveTool.GetType().Name);
            IPrimitiveCommandEvents primitive = HostRuntime.ActiveTool as IPrimitiveCommandEvents;
            ILocateCommandEvents locate = HostRuntime.ActiveTool as ILocateCommandEvents;
            HostRuntime.ActiveTool = null;
            primitive?.Cleanup();
            locate?.Cleanup();
        }

        public void StartPrimitive(IPrimitiveCommandEvents CommandHandler, bool UseSameView = false)
        {
            StartDefaultCommand();
            HostRuntime.ActiveTool = CommandHandler;
            HostRuntime.Print("Tool started: " + CommandHandler.GetType().Name);
            CommandHandler.Start();
        }

        public string CommandName
        {
            set { HostRuntime.Print("[Command] " + value); }
        }

        /// <summary>The stand-in has no cursor to snap.</summary>
        public void EnableAccuSnap()
        {
        }

        /// <summary>The stand-in has no cursor to set.</summary>
        public void SetDefaultCursor()
        {
        }

        public _Element LocateElement(ref Point3d Point, View View, bool ReadOnly)
        {
            double uor = HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster;
            ElementData element = Locate.Nearest(new Bentley.GeometryNET.DPoint3d(Point.X * uor, Point.Y * uor, Point.Z * uor));
            return element == null ? null : ElementObject.From(element);
        }

        public void StartDynamics()
        {
            // This stub only prints. Unlike MicroStation, it runs no dynamics, so it never calls
            // the active primitive handler's Dynamics method.
            HostRuntime.Print("Dynamics on");
        }
    }
}
