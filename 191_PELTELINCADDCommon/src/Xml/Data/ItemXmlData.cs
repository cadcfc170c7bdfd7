/*
 * Describes a placeable item for XML serialization. Names, pay item data, compute methods, block,
 * layer and class are stored as elements, with free-form adhoc entries alongside. Two properties
 * exist only at runtime.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    public class ItemXmlData
    {
        [XmlAttribute("ItemName")]
        public string ItemName { get; set; } = "";
        [XmlElement("ItemDescription")]
        public string ItemDescription { get; set; } = "";
        [XmlElement("PayItemId")]
        public string PayItemId { get; set; } = "";
        [XmlElement("PayItemDescription")]
        public string PayItemDescription { get; set; } = "";
        [XmlElement("ComputeMethod")]
        public string ComputeMethod { get; set; } = "";
        [XmlElement("ComputeMethod3D")]
        public string ComputeMethod3D { get; set; } = "";
        [XmlElement("ComputeMethodDescription")]
        public string ComputeMethodDescription { get; set; } = "";
        [XmlElement("UnitOfMeasure")]
        public string UnitOfMeasure { get; set; } = "";
        [XmlElement("Block")]
        public string Block { get; set; } = "";
        [XmlElement("Layer")]
        public string Layer { get; set; } = "";
        [XmlElement("Class")]
        public string Class { get; set; } = "";
        /// <summary>
        /// XmlIgnore members are never written. After reading, they hold their defaults: an empty
        /// path and Placeable set to true.
        /// </summary>
        [XmlIgnore]
        public string TreeViewFullPath { get; set; } = "";
        [XmlIgnore]
        public bool Placeable { get; set; } = true;
        /// <summary>
        /// Each entry is written as a repeated &lt;Adhocs&gt; element wrapping one &lt;Adhoc&gt;
        /// text element.
        /// </summary>
        [XmlElement("Adhocs")]
        public List<AdhocXmlData> Adhocs = new List<AdhocXmlData>();
    }

    [Serializable]
    public class AdhocXmlData
    {
        [XmlElement("Adhoc")]
        public string Adhoc { get; set; } = "";
    }
}
