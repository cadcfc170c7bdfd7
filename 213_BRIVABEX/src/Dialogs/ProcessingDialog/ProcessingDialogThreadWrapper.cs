/*
 * Runs a ProcessingDialog form on its own background thread with its own message loop, and lets
 * code on other threads drive it. The constructor hands the dialog a callback, and through it the
 * dialog supplies the delegates that become this wrapper's four events. Close, DoModal and
 * PrependText use Invoke to send their calls to the dialog thread when needed. DoModal blocks its
 * caller until the dialog's closed event signals a shared AutoResetEvent. A close request from the
 * user only sets UserRequestedExit.
 */
using System.Threading;
using System.Windows.Forms;  // Needed for closing method
using System.Drawing.Drawing2D;
using System.Resources;
using BRIVABEX.Delegates;
using System.Security;
using System.Security.Permissions;

namespace BRIVABEX.Dialogs.ProcessingDialog
{
    /// <summary>
    /// Wrapper to launch the ProcessingDialog thread and complete
    /// delegates.
    /// </summary>
    public class ProcessingDialogThreadWrapper
    {
        public event DoModalEventDelegate DoModalEvent;
        public event PrependTextEventDelegate PrependTextEvent;
        public event SetTopMostEventDelegate SetTopMostEvent;

        public event DoCloseEventDelegate DoCloseEvent;


        /// <summary>
        /// Set to true only by Dialog_CloseRequestEvent, and nothing here resets it, so the owner
        /// can poll it to stop its work.
        /// </summary>
        public bool UserRequestedExit=false;

        Thread DialogThread;

        AutoResetEvent ThreadEvent;
        ProcessingDialog Dialog;


        /// <summary>
        ///  CONSTRUCTOR
        /// </summary>
        public ProcessingDialogThreadWrapper()
        {
            // The callback is the only place the events get their handlers; until the dialog calls
            // it, Close, DoModal, PrependText and SetTopMost would invoke null events.
            Dialog= new ProcessingDialog( new CallBackEventDelegate( ProcessingDialog_CallBack) );
            Dialog.ClosedEvent +=new ClosedEventDelegate(Dialog_ClosedEvent);
            Dialog.CloseRequestEvent +=new CloseRequestEventDelegate(Dialog_CloseRequestEvent);
        }



        public void Show()
        {
            ThreadStart starter = new ThreadStart(ShowProcessingDialog);

            //Attempt to show dialog in a thread.
            DialogThread = new Thread(starter);
            // A background thread means an open dialog does not keep the process alive once the
            // foreground threads end.
            DialogThread.IsBackground = true;
            DialogThread.Start();

        }

        /// <summary>
        /// Close dialog
        /// </summary>
        public void Close()
        {
            // The form's controls belong to the thread running Application.Run, so calls from any
            // other thread are sent there through Invoke.
            if (Dialog.InvokeRequired)
                Dialog.Invoke(DoCloseEvent);
            else
                DoCloseEvent();
        }


        /// <summary>
        /// Show window in thread.
        /// </summary>
        private void ShowProcessingDialog()
        {
            // Gives this thread its own message loop, which runs until the dialog closes.
            System.Windows.Forms.Application.Run(Dialog);
        }


        public void DoModal()
        {
            // The event is created before the modal delegate runs so that Dialog_ClosedEvent can
            // find it and release the wait below; each call gets a new one.
            ThreadEvent = new AutoResetEvent(false);
            if (Dialog.InvokeRequired)
                Dialog.Invoke(DoModalEvent);
            else
                DoModalEvent();

            // Blocks the calling thread until the dialog closes and Dialog_ClosedEvent signals.
            ThreadEvent.WaitOne();
        }

        /// <param name="text"></param>
        public void PrependText(string text)
        {
            if (Dialog.InvokeRequired)
                Dialog.Invoke(PrependTextEvent, text);
            else
                PrependTextEvent(text);
        }

        /// <param name="topmost"></param>
        public void SetTopMost(bool topmost)
        {
            SetTopMostEvent(topmost);
        }

        void Dialog_ClosedEvent()
        {
            // ThreadEvent is null if DoModal was never called, and then no thread is waiting.
            if (ThreadEvent != null)
            {
                ThreadEvent.Set();
            }
        }

        /// <summary>
        /// Closed window from user
        /// </summary>
        void Dialog_CloseRequestEvent()
        {
            this.UserRequestedExit = true;
        }


        /// <summary>
        /// Implementation of General Call-Back Event to send needed delegate
        /// definations back to calling wrapper...
        /// </summary>
        public void ProcessingDialog_CallBack(DoModalEventDelegate do_modal,
                                              PrependTextEventDelegate prepend_text,
                                              SetTopMostEventDelegate set_topmost,
                                              DoCloseEventDelegate close_event)
        {

            this.DoModalEvent     += do_modal;
            this.PrependTextEvent += prepend_text;
            this.SetTopMostEvent  += set_topmost;
            this.DoCloseEvent     += close_event;
        }



    }
}
