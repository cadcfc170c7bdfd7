using System.Windows.Forms;
using System.Threading;

namespace BRIVABEX.Dialogs.WorkingDialog
{
    /// <summary>
    /// Shows the Working Dialog on its own thread so that its user interface does not lock up
    /// while the actual processing occurs on the main thread of the application.
    /// </summary>
    public class WorkingDialogThreadWrapper
    {
        private WorkingDialog Dialog;
        private Thread DialogThread;

        public WorkingDialogThreadWrapper()
        {
            // The dialog hands back its close delegate through this callback, so Close can only
            // work after the dialog has called it.
            Dialog = new WorkingDialog(new CallBackEventDelegate(WorkingDialog_CallBack));
        }

        internal void WorkingDialog_CallBack(DoCloseEventDelegate close_event)
        {
            DoCloseEvent += close_event;
        }

        internal void Show()
        {
            ThreadStart start_inst = new ThreadStart(ShowWorkingDialog);
            DialogThread = new Thread(start_inst);
            // A background thread does not keep the process alive if the dialog is never closed.
            DialogThread.IsBackground = true;
            DialogThread.Start();
        }

        internal event DoCloseEventDelegate DoCloseEvent;

        internal void Close()
        {
            DialogThread.Priority = System.Threading.ThreadPriority.Highest;
            Dialog.Invoke(DoCloseEvent);
            // Waits at most one second for the dialog thread to end, then returns anyway.
            DialogThread.Join(1000);
        }

        private void ShowWorkingDialog()
        {
            Application.Run(Dialog);
        }

    }
}
