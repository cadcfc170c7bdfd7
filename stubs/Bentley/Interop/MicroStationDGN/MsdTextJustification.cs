// Stand-in for the host's COM text justification enumeration (Bentley.Interop.MicroStationDGN.MsdTextJustification).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdTextJustification
    {
        msdTextJustificationLeftTop = 0,
        msdTextJustificationLeftCenter = 1,
        msdTextJustificationLeftBottom = 2,
        msdTextJustificationCenterTop = 6,
        msdTextJustificationCenterCenter = 7,
        msdTextJustificationCenterBottom = 8,
        msdTextJustificationRightTop = 12,
        msdTextJustificationRightCenter = 13,
        msdTextJustificationRightBottom = 14,
        /// <summary>The short names 194 uses.</summary>
        CenterTop = 6,
        CenterCenter = 7,
        RightCenter = 13,
    }
}
