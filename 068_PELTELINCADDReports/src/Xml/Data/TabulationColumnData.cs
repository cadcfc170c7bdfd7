/*
 * Holds a tabulation column layout as start, count and header-row strings, all empty by default;
 * marked obsolete.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class TabulationColumnData
    {
        public string Start { get; set; } = "";
        public string Count { get; set; } = "";
        public string HeaderRow { get; set; } = "";
    }
}
