/*
 * Describes a summary table header cell by title and by row and column spans defaulting to zero;
 * marked obsolete.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class SummaryTableHeaderData
    {
        public string Title { get; set; } = "";
        public int RowSpan { get; set; } = 0;
        public int ColSpan { get; set; } = 0;
    }
}
