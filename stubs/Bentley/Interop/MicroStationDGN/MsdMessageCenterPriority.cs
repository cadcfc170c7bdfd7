// Stand-in for the host's COM message centre priority enumeration (Bentley.Interop.MicroStationDGN.MsdMessageCenterPriority).
namespace Bentley.Interop.MicroStationDGN
{
    public enum MsdMessageCenterPriority
    {
        msdMessageCenterPriorityError = 10,
        msdMessageCenterPriorityWarning = 11,
        msdMessageCenterPriorityInfo = 12,
        /// <summary>The capitalised name 202's add-in uses (no Visual Basic part names it).</summary>
        MsdMessageCenterPriorityInfo = 12,
        msdMessageCenterPriorityDebug = 13,
        // The short names of 089_DalvoLor's embedded copy of this enumeration.
        Warning = 11,
        Info = 12,
    }
}
