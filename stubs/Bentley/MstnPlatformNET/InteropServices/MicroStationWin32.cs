// Stand-in for the host's main window as a WinForms owner (Bentley.MstnPlatformNET.InteropServices.MicroStationWin32):
// the stand-in host has no window of its own, so a hidden window stands in as the owner.
using System;
using System.Windows.Forms;

namespace Bentley.MstnPlatformNET.InteropServices
{
    public class MicroStationWin32 : IWin32Window
    {
        [ThreadStatic]
        private static Form window;

        public IntPtr Handle
        {
            get
            {
                // A hidden window stands for the host's main window (one a thread), so that a dialog or message box
                // it owns has an owner form.
                if (window == null || window.IsDisposed)
                    window = new Form { ShowInTaskbar = false, Text = "MicroStation" };
                return window.Handle;
            }
        }
    }
}
