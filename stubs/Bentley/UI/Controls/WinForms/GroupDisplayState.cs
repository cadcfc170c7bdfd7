// Stand-in for the host's state of a group panel (Bentley.UI.Controls.WinForms.GroupDisplayState): expanded, collapsed,
// or fixed open (no header).
namespace Bentley.UI.Controls.WinForms
{
    public enum GroupDisplayState
    {
        Expanded,
        Collapsed,
        Fixed,
    }
}
