/*
 * Defines the classes XmlSerializer maps to a PayItemReference document. The root holds a list of
 * PayItem elements, and each pay item carries its ID and type, a unit of measure, compute methods
 * and a set of named ad hoc values.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Xsl;
using System.Xml.Schema;
using System;



namespace PavementMarkingTool.AECObjects
{
    public class Adhoc
    {
        [XmlAttribute()]
        public string Name { get; set; }

        [XmlAttribute()]
        public string Value { get; set; }
    }

    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }

    }

    [Serializable]
    [XmlRoot("PayItemReference")]
    public class AECMergeDatabase
    {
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

        /// <summary>
        /// Read from an Adhocs wrapper element with one Adhoc child per entry. Each entry takes its
        /// name and value from XML attributes rather than child elements.
        /// </summary>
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
        /// Read from an attribute on the UnitOfMeasure element.
        /// </summary>
        [XmlAttribute()]
        public string units { get; set; }
    }

}
