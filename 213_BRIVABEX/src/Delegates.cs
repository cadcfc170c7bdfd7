// The delegates the processing dialog and the launched batch process hand on (declared nowhere; written from their
// uses in ProcessingDialog, its thread wrapper, LaunchProcess and the revision process).
namespace BRIVABEX.Delegates
{
    /// <summary>Raised when the launched batch process has finished.</summary>
    internal delegate void ProcessingFinishedDelegate();
}

namespace BRIVABEX.Dialogs.ProcessingDialog
{
    /// <summary>The dialog hands its own show, text, top-most and close handlers to its thread wrapper.</summary>
    public delegate void CallBackEventDelegate(DoModalEventDelegate do_modal, PrependTextEventDelegate prepend_text,
        SetTopMostEventDelegate set_topmost, DoCloseEventDelegate close_event);

    public delegate void DoModalEventDelegate();

    public delegate void PrependTextEventDelegate(string text);

    public delegate void SetTopMostEventDelegate(bool topmost);

    public delegate void DoCloseEventDelegate();

    public delegate void ClosedEventDelegate();

    public delegate void CloseRequestEventDelegate();
}
