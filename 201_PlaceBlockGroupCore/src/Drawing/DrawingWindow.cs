using System;
using System.Windows.Forms;

namespace PlaceBlockGroupCore.Drawing
{
    /// <summary>
    /// The drawing window, by its handle, as an owner for the placement's windows.
    /// </summary>
    public class DrawingWindow : IWin32Window
    {
        public DrawingWindow(IntPtr handle)
        {
            Handle = handle;
        }

        public IntPtr Handle { get; }
    }
}
