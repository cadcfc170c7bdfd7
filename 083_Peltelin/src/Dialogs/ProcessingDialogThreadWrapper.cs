/*
 * Runs a ProcessingDialog on its own background thread, inside its own message loop, so that the
 * calling thread keeps working while the dialog is shown. The constructor gives the dialog
 * ProcessingDialog_CallBack, which adds any close delegate it receives to DoCloseEvent. Close
 * raises that event and then waits for the dialog thread to end. Close needs Show to have run and
 * a delegate to have been added first; otherwise DialogThread or DoCloseEvent is null.
 */
using System.Threading;
using System.Windows.Forms;

namespace Peltelin.Dialogs
{
    /// <summary>
    /// Allows the main thread (such as the LandXML interface thread) to execute without pausing while the ProcessingDialog paces itself.
    /// </summary>
    public class ProcessingDialogThreadWrapper
    {
        internal event DoCloseEventDelegate DoCloseEvent;
        ProcessingDialog Dialog;
        Thread DialogThread;
       
        public ProcessingDialogThreadWrapper()
        { 
            Dialog = new ProcessingDialog(new CallBackEventDelegate(ProcessingDialog_CallBack));
        }
 
        internal void ProcessingDialog_CallBack(DoCloseEventDelegate close_event)
        {
            DoCloseEvent += close_event;
        }

        internal void Show()
        {
            ThreadStart show_processing_dialog_thread_delegate = new ThreadStart(ShowProcessingDialog); 
            DialogThread = new Thread(show_processing_dialog_thread_delegate);
            // As a background thread, it does not keep the process alive once every foreground
            // thread has ended.
            DialogThread.IsBackground = true;
            DialogThread.Start();
        }

        internal void Close()
        {
            DialogThread.Priority = ThreadPriority.Highest;
            DoCloseEvent();
            // Waits at most 1000 ms for the dialog thread to finish, then returns whether or not
            // it has ended.
            DialogThread.Join(1000);
        }
            
        void ShowProcessingDialog()
        {
            Application.Run(Dialog);
        }
    }
}
