// Stand-in for System.Windows.MessageBox (WPF), which Mono lacks: the same message box through WinForms.
namespace System.Windows
{
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText) =>
            Show(messageBoxText, "", MessageBoxButton.OK, MessageBoxImage.None);

        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            // Shown through WinForms. The casts keep the buttons and icon because each value of
            // MessageBoxButton and MessageBoxImage equals its WinForms counterpart.
            var result = System.Windows.Forms.MessageBox.Show(messageBoxText, caption, (System.Windows.Forms.MessageBoxButtons)button,
                (System.Windows.Forms.MessageBoxIcon)icon);
            switch (result)
            {
                case System.Windows.Forms.DialogResult.OK: return MessageBoxResult.OK;
                case System.Windows.Forms.DialogResult.Cancel: return MessageBoxResult.Cancel;
                case System.Windows.Forms.DialogResult.Yes: return MessageBoxResult.Yes;
                case System.Windows.Forms.DialogResult.No: return MessageBoxResult.No;
                default: return MessageBoxResult.None;
            }
        }
    }
}
