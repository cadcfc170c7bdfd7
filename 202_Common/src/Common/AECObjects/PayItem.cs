using System.Xml.Serialization;

namespace Common.AECObjects
{
    /// <summary>
    /// Reference entry separate from the catalogue PayItem; unit lookups match on payItemID.ID.
    /// </summary>
    public class PayItem
    {
        [XmlElement("PayItemID")]
        public PayItemID payItemID { get; set; }

        public string GroupId { get; set; }

        public string SpecBookVersion { get; set; }

        public string PayItemDescription { get; set; }

        /// <summary>
        /// Units are read from the units attribute of UnitOfMeasure.
        /// </summary>
        [XmlElement("UnitOfMeasure")]
        public UnitOfMeasure unitOfMeasure { get; set; }

        // this is where the PE comp methods are stored
        // CommonComponents
        public string ComputeMethod { get; set; }

        public string ComputeMethod3D { get; set; }

        public string ComputeMethodDescription { get; set; }

        // this is where the actual adhoc properites are stored
        // CommonComponents -> Adhocs

        [XmlArray("Adhocs"), XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }
    }
}
