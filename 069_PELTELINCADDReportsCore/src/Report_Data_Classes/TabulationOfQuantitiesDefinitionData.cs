/*
 * Holds a tabulation definition: descriptive strings, a start row, one TabulationColumnData and a
 * list of name and source columns. Four of its members are public fields rather than properties.
 */
namespace PELTELIN.CADD.Reports.Core.Report_Data_Classes;

public class TabulationOfQuantitiesDefinitionData
{
    public string Description = "";
    public string SpreadsheetType = "";
    public string WorksheetBaseName = "";
    public string WorksheetStartRow { get; set; } = "";
    public TabulationColumnData TabulationColumns = new TabulationColumnData();
    public List<ColumnData> Columns { get; set; } = new List<ColumnData>();
}
