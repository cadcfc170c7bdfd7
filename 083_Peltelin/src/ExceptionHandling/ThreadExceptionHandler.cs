/*
 * Handles unhandled exceptions on the Windows Forms UI thread by showing the exception type,
 * message and stack trace in a stop-icon box.
 */
using System;
using System.Threading;
using System.Windows.Forms;

namespace Peltelin.ExceptionHandling
{
    internal class ThreadExceptionHandler
    {
        internal void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            try
            {
                string error = e.Exception.GetType() + "\n\n" + e.Exception.Message + "\n\n[Stack Trace]\n" + e.Exception.StackTrace;           
                MessageBox.Show(error, "PELTELIN XS" + " Exception", MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
            catch
            {
                // If that box fails, a short fatal box is tried, and the application exits in
                // finally even if that box fails too.
                try
                {
                    MessageBox.Show("Fatal Error", "PELTELIN XS" + " Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
                finally
                {
                    System.Windows.Forms.Application.Exit();
                }
            }
        }
    }
}
