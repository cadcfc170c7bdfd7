/*
 * Maps one PayItem element for XmlSerializer. PayItemID and UnitOfMeasure become nested objects,
 * and each string property maps to a child element of the same name. The Adhoc pairs are read from
 * an Adhocs wrapper element that holds one Adhoc child per pair.
 */
using System.Xml.Serialization;

namespace Signals.AECObjects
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

        [XmlArrayItem("Adhoc")]
        [XmlArray("Adhocs")]
        public Adhoc[] adhoc { get; set; }
    }
}
