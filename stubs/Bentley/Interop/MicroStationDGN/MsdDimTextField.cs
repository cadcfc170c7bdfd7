// Stand-in for the host's COM dimension text field enumeration (Bentley.Interop.MicroStationDGN.MsdDimTextField).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdDimTextField
    {
        msdDimTextFieldPrimaryValue = 0,
        msdDimTextFieldUpperLimit = 1,
        msdDimTextFieldLowerLimit = 2,
        msdDimTextFieldMain = 3,
    }
}
