// Stand-in for the host's paper form interface (Bentley.MstnPlatformNET.Print.IPrinterForm).
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrinterForm
    {
        string Name { get; }
    }
}
