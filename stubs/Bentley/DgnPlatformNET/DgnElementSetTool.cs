// Stand-in for the host's element-set tool base (Bentley.DgnPlatformNET.DgnElementSetTool). InstallTool makes the tool the
// host's active tool and calls OnPostInstall; the host key-in "reset" hands a reset to the active tool; ExitTool ends it.
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public abstract class DgnElementSetTool
    {
        protected DgnElementSetTool() { }

        public bool DynamicsStarted { get; private set; }

        public void InstallTool()
        {
            (HostRuntime.ActiveTool as DgnElementSetTool)?.ExitTool();
            HostRuntime.ActiveTool = this;
            HostRuntime.Print("Tool installed: " + GetType().Name);
            OnPostInstall();
        }

        protected virtual void OnPostInstall() { }

        protected virtual bool OnResetButton(DgnButtonEvent ev)
        {
            OnRestartTool();
            return true;
        }

        protected virtual void OnRestartTool() { }

        public abstract StatusInt OnElementModify(Element element);

        protected void BeginDynamics()
        {
            DynamicsStarted = true;
        }

        protected void ExitTool()
        {
            DynamicsStarted = false;
            if (HostRuntime.ActiveTool == this)
            {
                HostRuntime.ActiveTool = null;
                HostRuntime.Print("Tool exited: " + GetType().Name);
            }
        }

        internal bool Reset(DgnButtonEvent ev)
        {
            return OnResetButton(ev);
        }
    }
}
