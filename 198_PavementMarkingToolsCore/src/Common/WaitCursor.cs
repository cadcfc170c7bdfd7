using System;
using System.Windows.Forms;

namespace Common
{
    /// <summary>
    /// Use in a using block; Dispose always restores the default cursor and clears UseWaitCursor,
    /// even if the constructor never set it.
    /// </summary>
    public class WaitCursor : IDisposable
    {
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
            Cursor.Current = Cursors.Default;
            Application.UseWaitCursor = false;
        }
    }
}
