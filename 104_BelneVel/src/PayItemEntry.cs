/*
 * One pay item number and description, written by XmlSerializer as elements with the same names.
 */
using System.Xml.Serialization;

namespace BelneVel
{
    public class PayItemEntry
    {
        [XmlElement("PayItemNumber")]
        public string PayItemNumber { get; set; }
        
        [XmlElement("PayItemDescription")]
        public string PayItemDescription { get; set; }
    }
}
