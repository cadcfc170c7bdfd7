// Stand-in for the host's main window as a WinForms owner (Bentley.MstnPlatformNET.InteropServices.MicroStationWin32):
// the stand-in host has no window, so dialogs owned by it have no owner window.
using System;
using System.Windows.Forms;

namespace Bentley.MstnPlatformNET.InteropServices
{
    public class MicroStationWin32 : IWin32Window
    {
        public IntPtr Handle
        {
            get { return IntPtr.Zero; }
        }
    }
}
