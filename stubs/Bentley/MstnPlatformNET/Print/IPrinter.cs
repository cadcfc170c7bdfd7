// Stand-in for the host's printer interface (Bentley.MstnPlatformNET.Print.IPrinter).
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrinter
    {
        void InitializeFromPltcfgFile(FileSpec pltcfgFile);
        IPrinterForm FindFormByName(string name);
        bool SupportsPrintAsSet { get; }
        void Release();
    }
}
