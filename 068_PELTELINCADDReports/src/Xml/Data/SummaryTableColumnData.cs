/*
 * Describes a summary table column by name, source and Adhoc strings, all empty by default; marked
 * obsolete.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class SummaryTableColumnData
    {
        public string Name { get; set; } = "";
        public string Source { get; set; } = "";
        public string Adhoc { get; set; } = "";
    }
}
