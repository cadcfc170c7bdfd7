/*
 * XML-serializable classes that describe a pay item reference document. The root element
 * PayItemReference holds repeated PayItem elements. Each PayItem carries an ID and type, a unit of
 * measure taken from an attribute, compute method texts and a list of Adhoc name/value pairs.
 * XmlSerializer maps elements and attributes onto these properties by their shape.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class UnitOfMeasure
    {
        /// <summary>
        /// Read from the XML attribute "units" on UnitOfMeasure, not from the element text.
        /// </summary>
        [XmlAttribute]
        public string units { get; set; }
    }

    public class PayItemID
    {
        public string ID { get; set; }
        public string Type { get; set; }
    }


    public class Adhoc
    {
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public string Value { get; set; }
    }

    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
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
        /// <summary>
        /// Serialized as one "Adhocs" wrapper element whose children are "Adhoc" elements, each
        /// holding its Name and Value as attributes.
        /// </summary>
        [XmlArray("Adhocs"), XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }
    }

    [Serializable()]
    [XmlRoot("PayItemReference")]
    public class AECMergeDatabase
    {
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }
}
