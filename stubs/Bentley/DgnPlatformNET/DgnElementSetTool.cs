// Stand-in for the host's element-set tool base (Bentley.DgnPlatformNET.DgnElementSetTool). InstallTool makes the tool the
// host's active tool and calls OnPostInstall; the host key-ins "point absolute" and "reset" hand a data point and a reset
// to the active tool; DoLocate finds the element at a data point; ExitTool ends it.
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public abstract partial class DgnElementSetTool
    {
        protected DgnElementSetTool() { }

        /// <summary>A tool with the host's tool name and prompt ids (the stand-in shows neither).</summary>
        protected DgnElementSetTool(int toolName, int toolPrompt) { }

        /// <summary>The elements the tool works on.</summary>
        protected ElementAgenda ElementAgenda { get; } = new ElementAgenda();

        /// <summary>Where the tool takes its elements from (the stand-in locates at data points).</summary>
        protected void SetElementSource(ElementSource source)
        {
        }

        public bool DynamicsStarted { get; private set; }

        public void InstallTool()
        {
            (HostRuntime.ActiveTool as DgnElementSetTool)?.ExitTool();
            if (!OnInstall())
                return;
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
            if (element == null)
                return null;
            HitPath path = new HitPath(element);
            string cantAcceptReason;
            // the tool may refuse the located element (the reason is shown)
            if (!OnPostLocate(path, out cantAcceptReason))
            {
                if (!string.IsNullOrEmpty(cantAcceptReason))
                    HostRuntime.Print(cantAcceptReason);
                return null;
            }
            return path;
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

        /// <summary>Whether the tool works on a copy of the located elements.</summary>
        public virtual bool WantMakeCopy()
        {
            return false;
        }

        /// <summary>Whether the accepting data point also identifies the next element.</summary>
        protected virtual bool AcceptIdentifiesNext()
        {
            return false;
        }

        /// <summary>Whether elements are located under the cursor without a data point (the stand-in has no cursor).</summary>
        protected virtual bool WantAutoLocate()
        {
            return false;
        }

        /// <summary>Starts element picking for the following data points (the stand-in locates on every data point).</summary>
        protected void BeginPickElements()
        {
        }

        /// <summary>Whether a located element brings its graphic group along (the stand-in locates single elements).</summary>
        protected virtual bool DoGroups()
        {
            return false;
        }

        /// <summary>Whether the tool asks for a point accepting the located elements.</summary>
        protected virtual bool NeedAcceptPoint()
        {
            return false;
        }

        /// <summary>Whether a selection set is worked on at a data point.</summary>
        protected virtual bool NeedPointForSelection()
        {
            return false;
        }

        /// <summary>Whether another element is located after this one.</summary>
        protected virtual bool WantAdditionalLocate(DgnButtonEvent ev)
        {
            return false;
        }

        /// <summary>Shows the prompt for the next step (the stand-in prints none).</summary>
        protected virtual void SetupAndPromptForNextAction()
        {
        }

        /// <summary>Prepares the located elements for the change; false refuses it.</summary>
        protected virtual bool SetupForModify(DgnButtonEvent ev, bool isDynamics)
        {
            return true;
        }

        /// <summary>Whether the located element is accepted; the reason when it is not.</summary>
        protected virtual bool OnPostLocate(HitPath path, out string cantAcceptReason)
        {
            cantAcceptReason = string.Empty;
            return true;
        }

        /// <summary>Called when the tool is installed; false keeps it from being installed.</summary>
        protected virtual bool OnInstall()
        {
            return true;
        }

        /// <summary>A modifier key (Ctrl, Shift) went down or up; true when the tool used it.</summary>
        protected virtual bool OnModifierKeyTransition(bool wentDown, int key)
        {
            return false;
        }

        protected virtual bool OnResetButton(DgnButtonEvent ev)
        {
            OnRestartTool();
            return true;
        }

        protected virtual void OnRestartTool() { }

        /// <summary>Called when the tool is uninstalled: it exits, or another tool is installed.</summary>
        protected virtual void OnCleanup() { }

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
                OnCleanup();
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
