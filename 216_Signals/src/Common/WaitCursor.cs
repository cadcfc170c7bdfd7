/*
 * Shows a wait cursor, or the app-starting cursor, from construction until Dispose, which resets
 * it to the default. Dispose also clears Application.UseWaitCursor, whether or not it was set.
 */
using System;
using System.Windows.Forms;

namespace Common
{
    public class WaitCursor : IDisposable
    {

        public WaitCursor(bool appStarting = false, bool applicationCursor = false)
        {
            System.Windows.Forms.Cursor.Current =  appStarting ? System.Windows.Forms.Cursors.AppStarting : System.Windows.Forms.Cursors.WaitCursor;
            if (applicationCursor)
                Application.UseWaitCursor = true;
        }

        public void Dispose()
        {
            System.Windows.Forms.Cursor.Current = Cursors.Default;
            Application.UseWaitCursor = false;
        }
    }
}
