/*
 * Runs a WorkingDialog on a separate background thread with its own message loop, so it stays
 * responsive while the calling thread works. The dialog hands its close delegate back through the
 * constructor callback. Close runs that delegate on the dialog's thread and then waits up to a
 * second for the thread to finish, so Show must run before Close.
 */
using System.Threading;

namespace BRIVABEX.Dialogs.WorkingDialog
{
    public class WorkingDialogThreadWrapper
    {
        private WorkingDialog Dialog;
        private Thread DialogThread;

        internal event DoCloseEventDelegate DoCloseEvent;

        public WorkingDialogThreadWrapper()
        {
            Dialog = new WorkingDialog(new CallBackEventDelegate(WorkingDialog_CallBack));
        }

        internal void WorkingDialog_CallBack(DoCloseEventDelegate close_event)
        {
            DoCloseEvent += close_event;
        }


        internal void Show()
        {
            System.Threading.ThreadStart ts = new System.Threading.ThreadStart(this.ShowWorkingDialog);
            DialogThread = new Thread(ts);
            DialogThread.IsBackground = true;
            DialogThread.Start();
        }

        internal void Close()
        {
            DialogThread.Priority = System.Threading.ThreadPriority.Highest;
            Dialog.Invoke(DoCloseEvent);
            DialogThread.Join(1000);
        }

        private void ShowWorkingDialog()
        {
            System.Windows.Forms.Application.Run(Dialog);
        }
    }
}
