// Stand-in for the host's COM model type enumeration (Bentley.Interop.MicroStationDGN.MsdModelType): the host's
// msdModelType names and the short names 056_DrainageCellBuilder uses, same values.
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdModelType
    {
        msdModelTypeNormal = 0,
        msdModelTypeSheet = 1,
        msdModelTypeDrawing = 2,
        Normal = 0,
        Sheet = 1,
        Drawing = 2,
        /// <summary>The sheet type under the capitalised name 212's SheetInfo library uses.</summary>
        MsdModelTypeSheet = 1,
    }
}
