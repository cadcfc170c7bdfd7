// Stand-in for the host's older add-in base class (Bentley.MicroStation.AddIn): created by the host through its IntPtr
// constructor, then Run with the command line; unloading raises the unload events.
using System;
using Bentley.Host;

namespace Bentley.MicroStation
{
    public abstract class AddIn : IHostedAddIn
    {
        public delegate void ReloadEventHandler(AddIn sender, ReloadEventArgs eventArgs);
        public delegate void UnloadedEventHandler(AddIn sender, UnloadedEventArgs eventArgs);

        public class ReloadEventArgs : EventArgs { }
        public class UnloadedEventArgs : EventArgs { }
        public class UnloadingEventArgs : EventArgs { }

        protected AddIn(IntPtr mdlDesc) { }

        public event ReloadEventHandler ReloadEvent;
        public event UnloadedEventHandler UnloadedEvent;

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
            OnUnloading(new UnloadingEventArgs());
            UnloadedEvent?.Invoke(this, new UnloadedEventArgs());
        }
    }
}
