/*
 * Plain pair of Name and Source strings, both defaulting to empty.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class ColumnData
{
    public string Name { get; set; } = "";
    public string Source { get; set; } = "";
}
