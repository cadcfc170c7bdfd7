using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Rebar.Tests
{
    /// <summary>
    /// Under Xvfb no window manager names the active window, so Mono's Form.ActiveForm (which reads the root window's
    /// _NET_ACTIVE_WINDOW) stays null. The program sets its title through Form.ActiveForm after saving and opening, as it
    /// would with its window active on a desktop; this names the form active the way a window manager would.
    /// </summary>
    internal static class ActiveWindow
    {
        [DllImport("libX11")] private static extern IntPtr XOpenDisplay(IntPtr name);
        [DllImport("libX11")] private static extern IntPtr XDefaultRootWindow(IntPtr display);
        [DllImport("libX11")] private static extern IntPtr XInternAtom(IntPtr display, string name, bool onlyIfExists);
        [DllImport("libX11")] private static extern int XChangeProperty(IntPtr display, IntPtr window, IntPtr property, IntPtr type, int format, int mode, ref IntPtr data, int count);
        [DllImport("libX11")] private static extern int XCloseDisplay(IntPtr display);

        public static void Set(Form form)
        {
            IntPtr display = XOpenDisplay(IntPtr.Zero);
            IntPtr window = form.Handle;
            XChangeProperty(display, XDefaultRootWindow(display), XInternAtom(display, "_NET_ACTIVE_WINDOW", false), (IntPtr)33, 32, 0, ref window, 1);
            XCloseDisplay(display);
        }
    }
}
