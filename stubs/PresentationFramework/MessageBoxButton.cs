// Stand-in for System.Windows.MessageBoxButton (WPF): the buttons of a message box (values as WinForms' MessageBoxButtons).
namespace System.Windows
{
    public enum MessageBoxButton
    {
        OK = 0,
        OKCancel = 1,
        YesNoCancel = 3,
        YesNo = 4,
    }
}
