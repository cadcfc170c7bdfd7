using System;
using System.Threading;
using System.Windows.Forms;

namespace BRIVABEX
{
  /// <summary>
  /// The program's handlers of exceptions no code caught (declared nowhere; written from Main's calls, as 083's
  /// ThreadExceptionHandler shows them): the exception's type, message and stack trace in a message box.
  /// </summary>
  internal class ApplicationUnhandledExceptionHandler
  {
    internal void Application_UnhandledException(object sender, UnhandledExceptionEventArgs e)
    {
      Exception ex = e.ExceptionObject as Exception;
      string error = ex == null ? Convert.ToString(e.ExceptionObject)
        : ex.GetType() + "\n\n" + ex.Message + "\n\n[Stack Trace]\n" + ex.StackTrace;
      MessageBox.Show(error, "SheetInfo Exception", MessageBoxButtons.OK, MessageBoxIcon.Stop);
    }
  }

  internal class ApplicationThreadExceptionHandler
  {
    internal void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
    {
      string error = e.Exception.GetType() + "\n\n" + e.Exception.Message + "\n\n[Stack Trace]\n" + e.Exception.StackTrace;
      MessageBox.Show(error, "SheetInfo Exception", MessageBoxButtons.OK, MessageBoxIcon.Stop);
    }
  }
}
