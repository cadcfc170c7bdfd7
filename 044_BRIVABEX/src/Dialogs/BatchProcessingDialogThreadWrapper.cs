using System;
using System.Threading;

namespace BRIVABEX.Dialogs
{
   /// <summary>
   /// Runs the BatchProcessingDialog on a thread of its own with its own message loop, so it stays
   /// responsive while the host thread opens and processes design files. The dialog hands its
   /// handlers over through the CallBackEventDelegate; SetDisplay and Close are passed on to it, and
   /// its Exit button sets UserRequestedExit, which the batch steps check.
   /// </summary>
   internal class BatchProcessingDialogThreadWrapper
   {
      private BatchProcessingDialog Dialog;
      private Thread DialogThread;
      private readonly ManualResetEvent DialogReady = new ManualResetEvent(false);
      private SetDisplayEventDelegate SetDisplayHandler;
      private SetTopMostEventDelegate SetTopMostHandler;
      private DoCloseEventDelegate CloseHandler;

      internal bool UserRequestedExit;

      internal event ClosedEventDelegate ClosedEvent;

      internal void Show()
      {
         DialogThread = new Thread(new ThreadStart(RunDialog));
         DialogThread.IsBackground = true;
         DialogThread.SetApartmentState(ApartmentState.STA);
         DialogThread.Start();
         DialogReady.WaitOne(5000);
      }

      private void RunDialog()
      {
         Dialog = new BatchProcessingDialog(new CallBackEventDelegate(Dialog_CallBack));
         Dialog.CloseRequestEvent += new CloseRequestEventDelegate(Dialog_CloseRequest);
         Dialog.Shown += (s, e) => DialogReady.Set();
         Dialog.FormClosed += (s, e) => { if (ClosedEvent != null) ClosedEvent(); };
         System.Windows.Forms.Application.Run(Dialog);
         DialogReady.Set();
      }

      private void Dialog_CallBack(DoModalEventDelegate do_modal, SetDisplayEventDelegate set_display, SetTopMostEventDelegate set_topmost, DoCloseEventDelegate close_event)
      {
         SetDisplayHandler = set_display;
         SetTopMostHandler = set_topmost;
         CloseHandler = close_event;
      }

      private void Dialog_CloseRequest()
      {
         UserRequestedExit = true;
      }

      /// <summary>
      /// Shows the current file and counts (negative counts leave them as they are) and adds a log
      /// line (an empty one adds none).
      /// </summary>
      internal void SetDisplay(String filename, int files_to_process, int files_processed, int errors, String log_entry)
      {
         if (SetDisplayHandler != null) SetDisplayHandler(filename, files_to_process, files_processed, errors, log_entry);
      }

      internal void SetTopMost(bool topmost)
      {
         if (SetTopMostHandler != null) SetTopMostHandler(topmost);
      }

      internal void Close()
      {
         if (CloseHandler != null) CloseHandler();
         if (DialogThread != null) DialogThread.Join(1000);
      }
   }
}
