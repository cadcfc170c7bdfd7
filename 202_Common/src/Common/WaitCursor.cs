/*
 * Shows a busy cursor while an instance is alive. The constructor sets the wait or app-starting
 * cursor, and optionally the application-wide wait cursor. Dispose restores both, so it suits a
 * using block.
 */
using System;
using System.Windows.Forms;

using Cursor = System.Windows.Forms.Cursor;
using Cursors = System.Windows.Forms.Cursors;


namespace Common
{
    /// <summary>
    /// Place this around any long-running method.
    /// </summary>
    public class WaitCursor : IDisposable
    {
        /// <summary>
        ///  
        /// </summary>
        /// <param name="appStarting"></param>
        public WaitCursor(bool appStarting = false, bool applicationCursor = false)
        {
            Cursor.Current = appStarting ? Cursors.AppStarting : Cursors.WaitCursor;

            if (applicationCursor)
            {
                Application.UseWaitCursor = true;
            }
        }
        public void Dispose()
        {
            // Dispose resets both cursors, even when applicationCursor was false.
            Cursor.Current = Cursors.Default;
            Application.UseWaitCursor = false;
        }
    }
}
