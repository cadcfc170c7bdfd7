// Stand-in for the host's print manager (Bentley.MstnPlatformNET.Print.PrintManager): makes printers, print sets and
// style managers. There is no print engine or device here: see Printer.
namespace Bentley.MstnPlatformNET.Print
{
    public class PrintManager : IPrintManager
    {
        public IPrinter CreatePrinter()
        {
            return new Printer();
        }

        public IPrintSet CreatePrintSet()
        {
            return new PrintSet();
        }

        public IPrintStyleManager CreatePrintStyleManager()
        {
            return new PrintStyleManager();
        }
    }
}
