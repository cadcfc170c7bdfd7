// Stand-in for the host's printer (a plot driver configuration and its device): it keeps the .pltcfg it was made from
// and finds paper forms by name. No renderer or device is to be had here, so it cannot print a set (SupportsPrintAsSet
// is false) and a print set is only written as its file.
namespace Bentley.MstnPlatformNET.Print
{
    public class Printer : IPrinter
    {
        public FileSpec PltcfgFile { get; private set; }

        public void InitializeFromPltcfgFile(FileSpec pltcfgFile)
        {
            PltcfgFile = pltcfgFile;
        }

        public IPrinterForm FindFormByName(string name)
        {
            return new PrinterForm(name);
        }

        public bool SupportsPrintAsSet
        {
            get { return false; }
        }

        public void Release()
        {
        }
    }
}
