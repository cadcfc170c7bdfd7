/*
 * Three string values, Start, Count and HeaderRow, each defaulting to empty.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class TabulationColumnData
{
    public string Start { get; set; } = "";
    public string Count { get; set; } = "";
    public string HeaderRow { get; set; } = "";
}
