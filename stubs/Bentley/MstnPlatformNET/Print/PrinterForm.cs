// Stand-in for one of a printer's paper forms: its name (e.g. "24X36").
namespace Bentley.MstnPlatformNET.Print
{
    public class PrinterForm : IPrinterForm
    {
        public PrinterForm(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
