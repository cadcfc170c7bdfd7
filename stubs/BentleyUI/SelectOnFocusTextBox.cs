// Stand-in for the host's text box that selects its whole text when it gets the keyboard focus
// (Bentley.UI.Controls.Wpf.SelectOnFocusTextBox).
using System.Windows.Controls;
using System.Windows.Input;

namespace Bentley.UI.Controls.Wpf
{
    public class SelectOnFocusTextBox : TextBox
    {
        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            SelectAll();
        }
    }
}
