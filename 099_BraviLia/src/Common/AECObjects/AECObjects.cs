/*
 * Plain classes that XmlSerializer maps to pay item XML. Each PayItem holds a PayItemID element
 * with ID and Type, several text fields, and a UnitOfMeasure element whose units attribute names
 * the unit. It also holds an Adhocs wrapper of Adhoc elements, each a Name and Value attribute
 * pair.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class Adhoc
    {
        [XmlAttributeAttribute()]
        public string Name { get; set; }
        [XmlAttributeAttribute()]
        public string Value { get; set; }
    }

    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
    }

    public class PayItemID
    {
        public string ID { get; set; }

        public string Type { get; set; }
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
        /// Read from an Adhocs wrapper element whose Adhoc children are stored in order.
        /// </summary>
        [XmlArray("Adhocs")]
        [XmlArrayItem("Adhoc")]
        public Adhoc[] adhoc { get; set; }
    }

    public class UnitOfMeasure
    {
        /// <summary>
        /// PayItemDBUtility.GetUnitOfMeasureFromAECMerge returns this attribute's text.
        /// </summary>
        [XmlAttributeAttribute()]
        public string units { get; set; }
    }

}
