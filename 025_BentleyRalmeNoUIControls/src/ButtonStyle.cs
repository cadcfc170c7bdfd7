namespace Bentley.RalmeNo.UI.Controls
{
    /// <summary>
    /// The combination of buttons a navigation button shows.
    /// </summary>
    public enum ButtonStyle
    {
        ButtonOkOnly,
        ButtonOkApply,
        ButtonOkCancel,
        ButtonOkApplyCancel,
        ButtonNextBack,
        ButtonNextBackCancel,
        ButtonCancelOnly,
    }
}
