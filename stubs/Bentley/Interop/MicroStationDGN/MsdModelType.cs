// Stand-in for the host's COM model type enumeration (Bentley.Interop.MicroStationDGN.MsdModelType).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdModelType
    {
        msdModelTypeNormal = 0,
        msdModelTypeSheet = 1,
        msdModelTypeDrawing = 2,
    }
}
