/*
 * Holds a pay item id with its row, column and function strings, all empty by default; marked
 * obsolete.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    [System.Obsolete("The Class is deprecated. Use by the old PELTELIN Takeoff Manager.")]
    public class PayItemIdLocationData
    {
        public string PayItemId { get; set; } = "";
        public string Row { get; set; } = "";
        public string Column { get; set; } = "";
        public string Function { get; set; } = "";
    }
}
