/*
 * Shows a WorkingDialog on its own background thread, which runs the form's message loop, and
 * closes it from the calling thread. The constructor gives the dialog a callback that adds a close
 * handler to DoCloseEvent. Close must come after Show, which creates DialogThread.
 */
using System.Windows.Forms;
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
            Dialog = new WorkingDialog(WorkingDialog_CallBack);
        }

        internal void WorkingDialog_CallBack(DoCloseEventDelegate close_event)
        {
            this.DoCloseEvent += close_event;
        }

        internal void Show()
        {
            ThreadStart ts = new ThreadStart(ShowWorkingDialog);
            this.DialogThread = new Thread(ts);
            this.DialogThread.IsBackground = true;
            this.DialogThread.Start();
        }

        internal void Close()
        {
            this.DialogThread.Priority = ThreadPriority.Highest;
            // Invoke runs the close handlers on the dialog's own thread, where the form lives.
            Dialog.Invoke(new MethodInvoker(delegate { this.DoCloseEvent(); }));
            // Waits at most one second for the dialog thread to end, then returns either way.
            this.DialogThread.Join(1000);
        }

        private void ShowWorkingDialog()
        {
            System.Windows.Forms.Application.Run(Dialog);
        }
    }
}
