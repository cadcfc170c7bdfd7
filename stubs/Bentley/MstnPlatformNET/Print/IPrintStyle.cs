// Stand-in for the host's print style interface (Bentley.MstnPlatformNET.Print.IPrintStyle).
namespace Bentley.MstnPlatformNET.Print
{
    public interface IPrintStyle
    {
        string Name { get; }
    }
}
