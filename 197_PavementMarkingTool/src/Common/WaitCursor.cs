using System;
using System.Windows.Forms;
namespace Common
{
    /// <summary>
    /// public class WaitCursor
    /// Using is set active wait cursor.

    /// </summary>
    public class WaitCursor : IDisposable
    {
        /// <summary>
        /// Sets System.Windows.Forms.Cursor.Current and
        /// Sets Application.UseWaitCursor
        /// </summary>
        /// <param name="appStarting">set cursor to AppStarting</param>
        /// <param name="applicationCursor">set UseWaitCursor</param>
        public WaitCursor(bool appStarting = false, bool applicationCursor = false)
        {
            // Cursor.Current only holds until the next message loop; applicationCursor also sets
            // UseWaitCursor, which lasts.
            Cursor.Current = appStarting ? Cursors.AppStarting : Cursors.WaitCursor;
            if (applicationCursor)
                Application.UseWaitCursor = true;
        }
        /// <summary>
        /// method IDisposable.Dispose().   
        /// Call it from a using(var p = WaitCursor()){}
        /// To reset wait cursors back to default.
        /// </summary>
        public void Dispose()
        {
            // Dispose always clears UseWaitCursor, even when this instance did not set it.
            Cursor.Current = Cursors.Default;
            Application.UseWaitCursor = false;
        }
    }
}
