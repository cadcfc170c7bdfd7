/*
 * Describes one summary table layout: a spreadsheet type, a first worksheet name with string row
 * bounds, worksheet naming fields, the pay item ids it covers, and lists of header and column
 * entries. ExpandedSummaryTableDefinitionData extends it with a second worksheet.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class SummaryTableDefinitionData
{
    public string Description { get; set; } = "";
    public string SpreadsheetType { get; set; } = "";
    public string WorksheetName1 { get; set; } = "";
    public string WorksheetStartRow1 { get; set; } = "";
    public string WorksheetEndRow1 { get; set; } = "";
    public string WorksheetNamingName { get; set; } = "";
    public string WorksheetNamingStartSuffix { get; set; } = "";
    public List<string> PayItemIdsList { get; set; } = new List<string>();
    public List<SummaryTableHeaderData> SummaryTableHeaderDataList { get; set; } = new List<SummaryTableHeaderData>();
    public List<SummaryTableColumnData> SummaryTableColumnDataList { get; set; } = new List<SummaryTableColumnData>();
}
