// Stand-in for the host's docking event arguments of a WPF dockable window (Bentley.MstnPlatformNET.WPF.DockEventArgs).
using System;

namespace Bentley.MstnPlatformNET.WPF
{
    public class DockEventArgs : EventArgs
    {
    }
}
