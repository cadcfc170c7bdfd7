// Stand-in for the host's add-in base class (Bentley.MstnPlatformNET.AddIn): the host creates the subclass through its
// IntPtr constructor, calls Run with the command line, and raises the unload events when it unloads the add-in.
using System;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public abstract class AddIn : IHostedAddIn
    {
        public delegate void ReloadEventHandler(AddIn sender, ReloadEventArgs eventArgs);
        public delegate void UnloadedEventHandler(AddIn sender, UnloadedEventArgs eventArgs);
        public delegate void UnloadingEventHandler(AddIn sender, UnloadingEventArgs eventArgs);

        public class ReloadEventArgs : EventArgs { }
        public class UnloadedEventArgs : EventArgs { }
        public class UnloadingEventArgs : EventArgs { }

        protected AddIn(IntPtr mdlDesc)
        {
            MdlDescriptor = mdlDesc;
        }

        internal IntPtr MdlDescriptor { get; }

        public event ReloadEventHandler ReloadEvent;
        public event UnloadedEventHandler UnloadedEvent;
        public event UnloadingEventHandler UnloadingEvent;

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
