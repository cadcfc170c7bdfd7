/*
 * XML-serializable shape of one PayItem element. The ID and the unit of measure come from child
 * elements, the Adhoc entries are read from an Adhocs wrapper element, and the remaining strings
 * map to elements with the same names.
 */
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class PayItem
    {
        [XmlElement("PayItemID")]
        public PayItemID payItemID { get; set; }
        public string GroupId { get; set; }
        public string SpecBookVersion { get; set; }
        public string PayItemDescription { get; set; }
        [XmlElement("UnitOfMeasure")]
        public UnitOfMeasure unitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
        public string ComputeMethod3D { get; set; }
        public string ComputeMethodDescription { get; set; }
        [XmlArray("Adhocs")]
        [XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }
    }
}
