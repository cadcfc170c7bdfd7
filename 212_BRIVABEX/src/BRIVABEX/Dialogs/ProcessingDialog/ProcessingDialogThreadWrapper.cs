/*
 * Runs a processing dialog on its own background thread with its own message loop, and lets other
 * threads drive it. The dialog is built on the constructing thread and receives a callback.
 * Through that callback it registers the modal, prepend-text, top-most and close handlers as this
 * wrapper's events. Show must run before the other calls. DoModal then blocks its caller until the
 * dialog reports that it has closed, and a user close request only raises a flag.
 */
namespace BRIVABEX.Dialogs.ProcessingDialog
{
    public class ProcessingDialogThreadWrapper
    {
        public event DoModalEventDelegate DoModalEvent;
        public event PrependTextEventDelegate PrependTextEvent;
        public event SetTopMostEventDelegate SetTopMostEvent;
        public event DoCloseEventDelegate DoCloseEvent;
        public bool UserRequestedExit;

        private System.Threading.Thread DialogThread;
        private System.Threading.AutoResetEvent ThreadEvent;
        private ProcessingDialog Dialog;

        public ProcessingDialogThreadWrapper()
        {
            // The four events stay null until the dialog calls ProcessingDialog_CallBack with its
            // handlers.
            Dialog = new ProcessingDialog(new CallBackEventDelegate(ProcessingDialog_CallBack));
            Dialog.ClosedEvent += new ClosedEventDelegate(Dialog_ClosedEvent);
            Dialog.CloseRequestEvent += new CloseRequestEventDelegate(Dialog_CloseRequestEvent);
        }

        public void Show()
        {
            System.Threading.ThreadStart proc = new System.Threading.ThreadStart(ShowProcessingDialog);
            DialogThread = new System.Threading.Thread(proc);
            // A background thread does not keep the process alive if the dialog is still open at
            // exit.
            DialogThread.IsBackground = true;
            DialogThread.Start();
        }

        public void Close()
        {
            // Uses Invoke when called from a thread other than the dialog's, so the close runs on
            // the dialog thread.
            if (Dialog.InvokeRequired)
                Dialog.Invoke(DoCloseEvent);
            else
                DoCloseEvent();
        }

        private void ShowProcessingDialog()
        {
            System.Windows.Forms.Application.Run(Dialog);
        }

        public void DoModal()
        {
            // The wait handle is created before the modal request, so a close that happens during
            // the Invoke still releases the wait below.
            ThreadEvent = new System.Threading.AutoResetEvent(false);
            if (Dialog.InvokeRequired)
                Dialog.Invoke(DoModalEvent);
            else
                DoModalEvent();
            // Blocks the caller until Dialog_ClosedEvent signals.
            ThreadEvent.WaitOne();
        }

        public void PrependText(string text)
        {
            if (Dialog.InvokeRequired)
                Dialog.Invoke(PrependTextEvent, text);
            else
                PrependTextEvent(text);
        }

        public void SetTopMost(bool topmost)
        {
            SetTopMostEvent(topmost);
        }

        private void Dialog_ClosedEvent()
        {
            // If DoModal was never called there is no wait handle to release.
            if (ThreadEvent != null)
            {
                ThreadEvent.Set();
            }
        }

        private void Dialog_CloseRequestEvent()
        {
            // Only records the request. Callers must check UserRequestedExit themselves.
            UserRequestedExit = true;
        }

        public void ProcessingDialog_CallBack(DoModalEventDelegate do_modal, PrependTextEventDelegate prepend_text, SetTopMostEventDelegate set_topmost, DoCloseEventDelegate close_event)
        {
            DoModalEvent += do_modal;
            PrependTextEvent += prepend_text;
            SetTopMostEvent += set_topmost;
            DoCloseEvent += close_event;
        }
    }
}
