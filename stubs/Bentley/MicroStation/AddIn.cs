// Stand-in for the host's older add-in base class (Bentley.MicroStation.AddIn): created by the host through its IntPtr
// constructor, then Run with the command line; unloading raises the unload events.
using System;
using Bentley.Host;

namespace Bentley.MicroStation
{
    public abstract class AddIn : IHostedAddIn, Bentley.ResourceManagement.IMatchLifetime
    {
        public delegate void ReloadEventHandler(AddIn sender, ReloadEventArgs eventArgs);
        public delegate void UnloadedEventHandler(AddIn sender, UnloadedEventArgs eventArgs);
        public delegate void NewDesignFileEventHandler(AddIn sender, NewDesignFileEventArgs eventArgs);
        public delegate void UnloadingEventHandler(AddIn sender, UnloadingEventArgs eventArgs);
        public delegate void ModelChangedEventHandler(AddIn sender, ModelChangedEventArgs eventArgs);

        /// <summary>A model made active (or deleted, undeleted), as the newer API's event tells it.</summary>
        public class ModelChangedEventArgs : EventArgs
        {
            public enum ChangeType
            {
                Active,
                Delete,
                UnDelete,
            }

            internal ModelChangedEventArgs(ChangeType change)
            {
                Change = change;
            }

            public ChangeType Change { get; }
        }

        /// <summary>A load of the add-in while it is loaded: the new load's command line (when the host hands it on).</summary>
        public class ReloadEventArgs : EventArgs
        {
            internal ReloadEventArgs(string[] commandLine = null)
            {
                CommandLine = commandLine;
            }

            public string[] CommandLine { get; }
        }
        public class UnloadedEventArgs : EventArgs { }
        /// <summary>The add-in's answer to an unload request (Ok unless it sets Cancel; ExitImmediately unloads as Ok does).</summary>
        public class UnloadingEventArgs : EventArgs
        {
            public enum Response { Ok = 0, Cancel = 1, ExitImmediately = 2, Unload = Ok }

            public Response ResponseCode { get; set; }
        }
        /// <summary>A design file opened (the stand-in raises the event for this API after a file opens).</summary>
        public class NewDesignFileEventArgs : EventArgs
        {
            public enum When
            {
                BeforeDesignFileClose,
                AfterDesignFileOpen,
            }

            public When WhenCode { get; } = When.AfterDesignFileOpen;
        }

        protected AddIn(IntPtr mdlDesc) { }

        public event ReloadEventHandler ReloadEvent;
        public event UnloadedEventHandler UnloadedEvent;
        public event NewDesignFileEventHandler NewDesignFileEvent;
        /// <summary>Raised when the add-in is asked to unload, before OnUnloading.</summary>
        public event UnloadingEventHandler UnloadingEvent;
        public event ModelChangedEventHandler ModelChangedEvent;

        /// <summary>Raises the model event on every loaded add-in of this API (with the newer API's).</summary>
        internal static void RaiseModelChanged(ModelChangedEventArgs.ChangeType change)
        {
            foreach (LoadedAddIn loaded in HostRuntime.AddIns.ToArray())
                (loaded.Instance as AddIn)?.ModelChangedEvent?.Invoke((AddIn)loaded.Instance, new ModelChangedEventArgs(change));
        }

        /// <summary>Raises the design file event on every loaded add-in of this API (after a file opens as the active one).</summary>
        internal static void RaiseNewDesignFile()
        {
            foreach (LoadedAddIn loaded in HostRuntime.AddIns.ToArray())
                (loaded.Instance as AddIn)?.NewDesignFileEvent?.Invoke((AddIn)loaded.Instance, new NewDesignFileEventArgs());
        }

        /// <summary>Raises the reload event (the host does when the loaded add-in is loaded again).</summary>
        internal void RaiseReload()
        {
            ReloadEvent?.Invoke(this, new ReloadEventArgs());
        }

        protected abstract int Run(string[] commandLine);

        protected virtual void OnUnloading(UnloadingEventArgs eventArgs)
        {
        }

        int IHostedAddIn.Start(string[] commandLine)
        {
            return Run(commandLine);
        }

        void IHostedAddIn.Unload()
        {
            UnloadingEventArgs unloading = new UnloadingEventArgs();
            UnloadingEvent?.Invoke(this, unloading);
            OnUnloading(unloading);
            UnloadedEvent?.Invoke(this, new UnloadedEventArgs());
        }
    }
}
