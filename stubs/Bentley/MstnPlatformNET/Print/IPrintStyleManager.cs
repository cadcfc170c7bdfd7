// Stand-in for the host's print style manager interface (Bentley.MstnPlatformNET.Print.IPrintStyleManager).
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrintStyleManager
    {
        IPrintStyle GetPrintStyleByName(string name);
    }
}
