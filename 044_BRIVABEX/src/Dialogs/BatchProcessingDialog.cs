/*
 * A progress window for a batch run shows the current file, the counts, a progress bar, a
 * scrolling log and an Exit button. The constructor builds the controls and hands four delegates
 * (show modal, update display, set topmost, close) to the caller's callback, so the owner drives
 * the window only through them. Each delegate routes its work through OnDialogThread, which posts
 * to the form's thread when called from elsewhere. Exit does not close the window; it raises
 * CloseRequestEvent.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs
{
   /// <summary>
   /// The batch progress window: current file, files to process, processed and errors, a log, and
   /// an Exit button that asks the batch to stop after the current step. Its handlers are handed to
   /// the owner through the CallBackEventDelegate; each marshals onto the dialog's own thread.
   /// </summary>
   internal class BatchProcessingDialog : Form
   {
      private readonly Label lblFile = new Label();
      private readonly Label lblCounts = new Label();
      private readonly ProgressBar progress = new ProgressBar();
      private readonly ListBox lstLog = new ListBox();
      private readonly Button btnExit = new Button();
      /// <summary>
      /// These are the last known counts; SetDisplay keeps a count when passed a negative value, so
      /// callers send -1 to change only the log.
      /// </summary>
      private int FilesToProcess, FilesProcessed, Errors;

      internal event CloseRequestEventDelegate CloseRequestEvent;

      internal BatchProcessingDialog(CallBackEventDelegate callback)
      {
         Text = "BRIVABEX.Batch";
         ClientSize = new Size(480, 300);
         FormBorderStyle = FormBorderStyle.FixedDialog;
         MaximizeBox = false;
         lblFile.SetBounds(10, 10, 460, 18);
         lblCounts.SetBounds(10, 32, 460, 18);
         progress.SetBounds(10, 54, 460, 16);
         lstLog.SetBounds(10, 76, 460, 180);
         btnExit.Text = "Exit";
         btnExit.SetBounds(395, 264, 75, 26);
         btnExit.Click += new EventHandler(btnExit_Click);
         Controls.AddRange(new Control[] { lblFile, lblCounts, progress, lstLog, btnExit });

         // The delegates reach the owner during construction, before the form is shown.
         callback(new DoModalEventDelegate(DoModal), new SetDisplayEventDelegate(SetDisplay),
                  new SetTopMostEventDelegate(SetTopMostValue), new DoCloseEventDelegate(DoClose));
      }

      private void OnDialogThread(MethodInvoker action)
      {
         if (IsDisposed) return;
         // An update for a disposed form is skipped, and one whose BeginInvoke throws
         // InvalidOperationException is dropped without notice.
         if (InvokeRequired) { try { BeginInvoke(action); } catch (InvalidOperationException) { } }
         else action();
      }

      private void DoModal()
      {
         // ShowDialog blocks the dialog's thread until the form closes; the Visible check stops a
         // second call from showing it again.
         OnDialogThread(delegate { if (!Visible) ShowDialog(); });
      }

      private void SetDisplay(String filename, int files_to_process, int files_processed, int errors, String log_entry)
      {
         OnDialogThread(delegate
         {
            if (filename.Length > 0) lblFile.Text = filename;
            if (files_to_process >= 0) FilesToProcess = files_to_process;
            if (files_processed >= 0) FilesProcessed = files_processed;
            if (errors >= 0) Errors = errors;
            lblCounts.Text = "Files: " + FilesToProcess + "   Processed: " + FilesProcessed + "   Errors: " + Errors;
            // The maximum is at least 1, so an empty batch still gives a valid bar; the value is
            // clamped because processed can pass the file count, so 5 files with 6 processed gives
            // a value of 5.
            progress.Maximum = Math.Max(FilesToProcess, 1);
            progress.Value = Math.Min(FilesProcessed, progress.Maximum);
            // Add returns the new item's index, and setting TopIndex to it scrolls the log to the
            // newest line.
            if (log_entry.Length > 0) lstLog.TopIndex = lstLog.Items.Add(log_entry);
         });
      }

      private void SetTopMostValue(bool topmost)
      {
         OnDialogThread(delegate { TopMost = topmost; });
      }

      private void DoClose()
      {
         OnDialogThread(delegate { Close(); });
      }

      private void btnExit_Click(object sender, EventArgs e)
      {
         // Disabling the button stops the request from being raised twice.
         btnExit.Enabled = false;
         lstLog.Items.Add("Exit requested: the batch stops after the current step.");
         if (CloseRequestEvent != null) CloseRequestEvent();
      }
   }
}
