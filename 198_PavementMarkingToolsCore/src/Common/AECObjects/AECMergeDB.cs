/*
 * XML model of a pay item reference file. The PayItemReference root holds repeated PayItem
 * elements, and each one carries an ID and type, descriptive and compute-method text, a unit
 * attribute and a list of adhoc name/value pairs.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects{
    [XmlRoot("PayItemReference"), Serializable]
    public class AECMergeDatabase {
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }

    public class PayItem {
        /// <summary>
        /// The explicit element name is needed because the property is camel-cased; without it
        /// XmlSerializer would look for a payItemID element.
        /// </summary>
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

    public class PayItemID {
        public string ID { get; set; }
        public string Type { get; set; }
    }
    public class UnitOfMeasure {
        /// <summary>
        /// Read from the units attribute of the UnitOfMeasure element, not from its text.
        /// </summary>
        [XmlAttribute]
        public string units { get; set; }
    }
    public class Adhocs {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
    }

    public class Adhoc {
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public string Value { get; set; }
    }
    
}
