/*
 * Four string fields that tie a pay item id to a row, a column and a function.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class PayItemIdLocationData
{
    public string PayItemId { get; set; } = "";
    public string Row { get; set; } = "";
    public string Column { get; set; } = "";
    public string Function { get; set; } = "";
}
