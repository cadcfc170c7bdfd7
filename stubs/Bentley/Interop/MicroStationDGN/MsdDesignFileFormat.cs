// Stand-in for the host's COM design-file format enumeration (Bentley.Interop.MicroStationDGN.MsdDesignFileFormat).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDesignFileFormat
    {
        msdDesignFileFormatUnknown = 0,
        msdDesignFileFormatV7 = 1,
        msdDesignFileFormatV8 = 2,
        msdDesignFileFormatDWG = 3,
        msdDesignFileFormatDXF = 4,
    }
}
