/*
 * Defines a tabulation of quantities: description, spreadsheet type, worksheet base name and start
 * row, one TabulationColumnData layout and a list of ColumnData. All members are pre-initialized
 * so none start null; marked obsolete.
 */
using System.Collections.Generic;

namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class TabulationOfQuantitiesDefinitionData
    {
        public string Description = "";
        public string SpreadsheetType = "";
        public string WorksheetBaseName = "";
        public string WorksheetStartRow { get; set; } = "";
        public TabulationColumnData TabulationColumns = new TabulationColumnData();
        public List<ColumnData> Columns { get; set; } = new List<ColumnData>();
    }
}
