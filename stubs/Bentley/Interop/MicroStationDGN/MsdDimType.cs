// Stand-in for the host's COM dimension type enumeration (Bentley.Interop.MicroStationDGN.MsdDimType): the note type
// the parts create.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDimType
    {
        msdDimTypeSizeArrow = 1,
        msdDimTypeNote = 25,
    }
}
