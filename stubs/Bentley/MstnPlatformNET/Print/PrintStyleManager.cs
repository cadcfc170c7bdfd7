// Stand-in for the host's print style manager: a style is known by its name only (no style files are read here).
namespace Bentley.MstnPlatformNET.Print
{
    public class PrintStyleManager : IPrintStyleManager
    {
        public IPrintStyle GetPrintStyleByName(string name)
        {
            return new PrintStyle(name);
        }
    }
}
