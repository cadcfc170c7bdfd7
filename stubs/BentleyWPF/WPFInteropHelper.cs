// Stand-in for the host's WPF window helper (Bentley.MstnPlatformNET.WPF.WPFInteropHelper): attaches a WPF window to the
// host as a dockable window of an add-in under a name, and detaches it. The stand-in host has no window frame to dock
// into: it keeps which add-in and name the window is attached under.
using System;
using System.Windows;
using Bentley.MstnPlatformNET;

namespace Bentley.MstnPlatformNET.WPF
{
    public class WPFInteropHelper : IDisposable
    {
        private readonly Window window;

        public WPFInteropHelper(Window window)
        {
            this.window = window;
        }

        /// <summary>The add-in the window is attached to (null when detached).</summary>
        public AddIn AddIn { get; private set; }

        /// <summary>The name the window is attached under.</summary>
        public string WindowName { get; private set; }

        public void Attach(AddIn addIn, bool dockable, string windowName)
        {
            AddIn = addIn;
            WindowName = windowName;
        }

        public void Detach()
        {
            AddIn = null;
        }

        public void Dispose()
        {
            Detach();
        }
    }
}
