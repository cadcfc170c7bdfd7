// Stand-in for the host's element-set tool base (Bentley.DgnPlatformNET.DgnElementSetTool). InstallTool makes the tool the
// host's active tool and calls OnPostInstall; the host key-ins "point absolute" and "reset" hand a data point and a reset
// to the active tool; DoLocate finds the element at a data point; ExitTool ends it.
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

        /// <summary>Called as the cursor moves while dynamics run (the stand-in has no cursor: no frame is drawn).</summary>
        protected virtual void OnDynamicFrame(DgnButtonEvent ev)
        {
        }

        protected virtual bool OnDataButton(DgnButtonEvent ev)
        {
            return false;
        }

        /// <summary>The element nearest the event's point in the active model, or null when none is within tolerance.</summary>
        protected HitPath DoLocate(DgnButtonEvent ev, bool newSearch, int complexComponent)
        {
            ElementData element = Locate.Nearest(ev.Point);
            return element == null ? null : new HitPath(element);
        }

        protected void SetLocateCursor(bool enableLocate)
        {
        }

        /// <summary>The prompt the tool shows (the stand-in prints nothing for it).</summary>
        protected virtual string GetToolName()
        {
            return GetType().Name;
        }

        /// <summary>Whether the tool changes the located elements in place (true) or works on copies.</summary>
        protected virtual bool IsModifyOriginal()
        {
            return true;
        }

        protected virtual bool WantDynamics()
        {
            return false;
        }

        /// <summary>Starts element picking for the following data points (the stand-in locates on every data point).</summary>
        protected void BeginPickElements()
        {
        }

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

        protected virtual void ExitTool()
        {
            DynamicsStarted = false;
            if (HostRuntime.ActiveTool == this)
            {
                HostRuntime.ActiveTool = null;
                HostRuntime.Print("Tool exited: " + GetType().Name);
            }
        }

        internal bool DataButton(DgnButtonEvent ev)
        {
            return OnDataButton(ev);
        }

        internal bool Reset(DgnButtonEvent ev)
        {
            return OnResetButton(ev);
        }
    }
}
