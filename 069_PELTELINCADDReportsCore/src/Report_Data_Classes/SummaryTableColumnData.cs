/*
 * Plain Name, Source and Adhoc strings, each defaulting to empty.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class SummaryTableColumnData
{
    public string Name { get; set; } = "";
    public string Source { get; set; } = "";
    public string Adhoc { get; set; } = "";
}
