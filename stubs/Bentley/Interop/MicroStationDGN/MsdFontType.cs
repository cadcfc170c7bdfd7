// Stand-in for the host's COM font kinds (Bentley.Interop.MicroStationDGN.MsdFontType), as the parts name them
// (082 names the Windows TrueType kind msdFontTypeTrueType: the same kind).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdFontType
    {
        msdFontTypeMicroStation = 0,
        msdFontTypeSHX = 1,
        msdFontTypeWindowsTrueType = 2,
        msdFontTypeTrueType = msdFontTypeWindowsTrueType
    }
}
