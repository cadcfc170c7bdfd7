/*
 * Delegate signatures linking a batch-processing dialog and its caller: a callback hands over
 * delegates for showing it modally, updating the progress display, toggling top-most state and
 * closing it, plus closed and close-request notifications.
 */
using System;

namespace BRIVABEX.Dialogs
{
   internal delegate void CallBackEventDelegate(DoModalEventDelegate do_modal,
                                                SetDisplayEventDelegate set_display,
                                                SetTopMostEventDelegate set_topmost,
                                                DoCloseEventDelegate close_event);

   internal delegate void DoModalEventDelegate();

   internal delegate void SetDisplayEventDelegate(String filename, int files_to_process, int files_processed, int errors, String log_entry);

   internal delegate void SetTopMostEventDelegate(bool topmost);

   internal delegate void DoCloseEventDelegate();

   internal delegate void ClosedEventDelegate();

   internal delegate void CloseRequestEventDelegate();
}
