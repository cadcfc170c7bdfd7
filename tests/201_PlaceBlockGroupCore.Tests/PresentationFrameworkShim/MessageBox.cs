// Test-side stand-in for WPF's System.Windows.MessageBox (Mono has no WPF): the box is not shown; its text is printed
// and the box answers OK, as a click would.
[assembly: System.Reflection.AssemblyVersion("4.0.0.0")]

namespace System.Windows
{
    public enum MessageBoxResult
    {
        None = 0,
        OK = 1,
        Cancel = 2,
        Yes = 6,
        No = 7,
    }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText)
        {
            Console.WriteLine("[MessageBox] " + messageBoxText);
            return MessageBoxResult.OK;
        }
    }
}
