/*
 * Maps a pay-item reference XML document for XmlSerializer: a PayItemReference root holds repeated
 * PayItem entries, each with an ID/type pair, a unit of measure and an Adhocs list. Properties
 * without attributes map to elements of the same name.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    [Serializable]
    [XmlRootAttribute("PayItemReference")]
    public class AECMergeDatabase
    {
        /// <summary>
        /// PayItem elements sit directly under the root, with no wrapping list element.
        /// </summary>
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }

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

    public class PayItemID
    {
        public string ID { get; set; }
        public string Type { get; set; }
    }

    public class UnitOfMeasure
    {
        /// <summary>
        /// Read from a units attribute on the UnitOfMeasure element, not from a child element.
        /// </summary>
        [XmlAttribute]
        public string units { get; set; }
    }
}
