/*
 * Shows a WorkingDialog on a separate background thread that runs its own message loop, and closes
 * it by marshalling the collected close delegates onto that thread; Show must run before Close.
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
            Dialog = new WorkingDialog(new CallBackEventDelegate(WorkingDialog_CallBack));
        }


        internal void WorkingDialog_CallBack(DoCloseEventDelegate close_event)
        {
            DoCloseEvent += close_event;
        }


        internal void Show()
        {
            ThreadStart start = new ThreadStart(ShowWorkingDialog);
            
            DialogThread = new Thread(start);
            DialogThread.IsBackground = true;
            DialogThread.Start();
        }

        internal void Close()
        {
            DialogThread.Priority = ThreadPriority.Highest;

            // Control.Invoke runs the delegates gathered through WorkingDialog_CallBack on the
            // dialog's own thread, where the form may be touched.
            Dialog.Invoke(DoCloseEvent);

            // Waits at most one second for the message loop to end.
            DialogThread.Join(1000);
        }

        private void ShowWorkingDialog()
        {
            Application.Run(Dialog);
        }


    }
}
