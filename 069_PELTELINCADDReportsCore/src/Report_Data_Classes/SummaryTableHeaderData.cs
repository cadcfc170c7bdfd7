/*
 * A header title with integer row and column spans, both defaulting to zero.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class SummaryTableHeaderData
{
    public string Title { get; set; } = "";
    public int RowSpan { get; set; } = 0;
    public int ColSpan { get; set; } = 0;
}
