// Stand-in for the host's add-in base class (Bentley.MstnPlatformNET.AddIn): the host creates the subclass through its
// IntPtr constructor, calls Run with the command line, and raises the unload events when it unloads the add-in.
using System;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public abstract partial class AddIn : IHostedAddIn
    {
        public delegate void ReloadEventHandler(AddIn sender, ReloadEventArgs eventArgs);
        public delegate void UnloadedEventHandler(AddIn sender, UnloadedEventArgs eventArgs);
        public delegate void UnloadingEventHandler(AddIn sender, UnloadingEventArgs eventArgs);
        public delegate void NewDesignFileEventHandler(AddIn sender, NewDesignFileEventArgs eventArgs);
        public delegate void ModelChangedEventHandler(AddIn sender, ModelChangedEventArgs eventArgs);

        /// <summary>A load of the add-in while it is loaded: the new load's command line.</summary>
        public class ReloadEventArgs : EventArgs
        {
            internal ReloadEventArgs(string[] commandLine)
            {
                CommandLine = commandLine;
            }

            public string[] CommandLine { get; }
        }
        public class UnloadedEventArgs : EventArgs { }
        public class UnloadingEventArgs : EventArgs { }

        /// <summary>A design file event: before the active file closes, or after a file opens as the active one.</summary>
        public class NewDesignFileEventArgs : EventArgs
        {
            public enum When
            {
                BeforeDesignFileClose = 0,
                AfterDesignFileOpen = 1,
            }

            internal NewDesignFileEventArgs(When whenCode)
            {
                WhenCode = whenCode;
            }

            public When WhenCode { get; }
        }

        /// <summary>A change to a model of the active file: made active, deleted, or restored after a delete.</summary>
        public class ModelChangedEventArgs : EventArgs
        {
            public enum ChangeType
            {
                Active,
                Delete,
                UnDelete,
            }

            internal ModelChangedEventArgs(ModelData model, ChangeType change)
            {
                DgnModelRef = new Bentley.DgnPlatformNET.DgnModel(model);
                Change = change;
            }

            public Bentley.DgnPlatformNET.DgnModel DgnModelRef { get; }
            public ChangeType Change { get; }
        }

        protected AddIn(IntPtr mdlDesc)
        {
            MdlDescriptor = mdlDesc;
        }

        internal IntPtr MdlDescriptor { get; }

        /// <summary>How the add-in was loaded: always as an application (mdl load) in the stand-in.</summary>
        public MdlApplicationType ApplicationType
        {
            get { return MdlApplicationType.Application; }
        }

        /// <summary>Raises the reload event (the host does when the loaded add-in is loaded again).</summary>
        internal void RaiseReload(string[] commandLine)
        {
            ReloadEvent?.Invoke(this, new ReloadEventArgs(commandLine));
        }

        public event ReloadEventHandler ReloadEvent;
        public event UnloadedEventHandler UnloadedEvent;
        public event UnloadingEventHandler UnloadingEvent;
        public event NewDesignFileEventHandler NewDesignFileEvent;
        public event ModelChangedEventHandler ModelChangedEvent;

        /// <summary>Raises the model changed event on every loaded add-in (the host calls it as models change).</summary>
        internal static void RaiseModelChanged(ModelData model, ModelChangedEventArgs.ChangeType change)
        {
            foreach (LoadedAddIn loaded in HostRuntime.AddIns.ToArray())
                (loaded.Instance as AddIn)?.ModelChangedEvent?.Invoke((AddIn)loaded.Instance, new ModelChangedEventArgs(model, change));
            Bentley.MicroStation.AddIn.RaiseModelChanged((Bentley.MicroStation.AddIn.ModelChangedEventArgs.ChangeType)change);
        }

        /// <summary>Raises the design file event on every loaded add-in (the host calls it as files close and open).</summary>
        internal static void RaiseNewDesignFile(NewDesignFileEventArgs.When whenCode)
        {
            foreach (LoadedAddIn loaded in HostRuntime.AddIns.ToArray())
                (loaded.Instance as AddIn)?.NewDesignFileEvent?.Invoke((AddIn)loaded.Instance, new NewDesignFileEventArgs(whenCode));
        }

        /// <summary>Whether an add-in with this task id is loaded (case-insensitive).</summary>
        public static bool IsAddInLoaded(string taskId)
        {
            return HostRuntime.AddIns.Exists(a => string.Equals(a.TaskId, taskId, StringComparison.OrdinalIgnoreCase));
        }

        protected abstract int Run(string[] commandLine);

        protected virtual void OnUnloading(UnloadingEventArgs eventArgs)
        {
            UnloadingEvent?.Invoke(this, eventArgs);
        }

        int IHostedAddIn.Start(string[] commandLine)
        {
            return Run(commandLine);
        }

        void IHostedAddIn.Unload()
        {
            OnUnloading(new UnloadingEventArgs());
            UnloadedEvent?.Invoke(this, new UnloadedEventArgs());
        }
    }
}
