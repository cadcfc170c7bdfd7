/*
 * Extends the summary table definition with a second worksheet name and row range, still kept as
 * strings, plus a list of pay item id locations.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class ExpandedSummaryTableDefinitionData : SummaryTableDefinitionData
{
    public string WorksheetName2 { get; set; } = "";
    public string WorksheetStartRow2 { get; set; } = "";
    public string WorksheetEndRow2 { get; set; } = "";
    public List<PayItemIdLocationData> PayItemIdLocationDataList { get; set; } = new List<PayItemIdLocationData>();
}
