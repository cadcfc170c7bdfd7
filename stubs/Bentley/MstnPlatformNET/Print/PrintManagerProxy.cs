// Stand-in for the host's print manager proxy (Bentley.MstnPlatformNET.Print.PrintManagerProxy): hands out the
// session's local print manager.
namespace Bentley.MstnPlatformNET.Print
{
    public static class PrintManagerProxy
    {
        private static readonly PrintManager local = new PrintManager();

        public static IPrintManager GetLocalPrintManager()
        {
            return local;
        }
    }
}
