// Stand-in for the host's print manager interface (Bentley.MstnPlatformNET.Print.IPrintManager): what makes printers,
// print sets and style managers.
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrintManager
    {
        IPrinter CreatePrinter();
        IPrintSet CreatePrintSet();
        IPrintStyleManager CreatePrintStyleManager();
    }
}
