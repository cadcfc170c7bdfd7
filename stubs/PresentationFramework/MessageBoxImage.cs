// Stand-in for System.Windows.MessageBoxImage (WPF): the icon of a message box (values as WinForms' MessageBoxIcon).
namespace System.Windows
{
    public enum MessageBoxImage
    {
        None = 0,
        Error = 16,
        Hand = 16,
        Stop = 16,
        Question = 32,
        Exclamation = 48,
        Warning = 48,
        Asterisk = 64,
        Information = 64,
    }
}
