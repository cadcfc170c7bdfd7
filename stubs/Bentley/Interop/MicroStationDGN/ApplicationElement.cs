// Stand-in for the host's COM application element (Bentley.Interop.MicroStationDGN.ApplicationElement): a non-graphic
// element holding an application's data block. The stand-in's models hold none (AsApplicationElement gives null).
namespace Bentley.Interop.MicroStationDGN
{
    public interface ApplicationElement
    {
        int ApplicationID { get; }
        DataBlock GetApplicationData();
    }
}
