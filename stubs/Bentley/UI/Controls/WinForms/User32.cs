// Stand-in for the host's user32 wrapper (Bentley.UI.Controls.WinForms.User32): MsgWaitForMultipleObjects waits without
// Windows handles here: it sleeps for the timeout (in milliseconds, at most 50 so a message loop keeps pumping) and
// answers WAIT_TIMEOUT (258).
using System;
using System.Threading;

namespace Bentley.UI.Controls.WinForms
{
    public static class User32
    {
        public static int MsgWaitForMultipleObjects(int count, IntPtr handles, bool waitAll, int milliseconds, int wakeMask)
        {
            Thread.Sleep(Math.Min(milliseconds, 50));
            return 258;
        }
    }
}
