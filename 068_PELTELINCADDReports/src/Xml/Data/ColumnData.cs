/*
 * Pairs a column name with a source string, both empty by default; marked obsolete.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class ColumnData
    {
        public string Name { get; set; } = "";
        public string Source { get; set; } = "";
    }
}
