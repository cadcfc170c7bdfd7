// Stand-in for Autodesk.AutoCAD.Windows.Window: a host window (a document's frame) by its handle. There are no
// native windows here: the handle is zero.
using System;

namespace Autodesk.AutoCAD.Windows
{
    public class Window
    {
        internal Window() { }

        public IntPtr Handle => IntPtr.Zero;

        /// <summary>Whether the window shows (kept as set; a palette set shows its form).</summary>
        public virtual bool Visible { get; set; }
    }
}
