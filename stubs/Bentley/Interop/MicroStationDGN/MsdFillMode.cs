// Stand-in for the host's COM fill mode enumeration (Bentley.Interop.MicroStationDGN.MsdFillMode).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdFillMode
    {
        msdFillModeNotFilled = 0,
        msdFillModeFilled = 1,
        msdFillModeUseActive = -1,
        msdFillModeFilledOutlined = 2,
        /// <summary>The short name 194 uses.</summary>
        NotFilled = 0,
    }
}
