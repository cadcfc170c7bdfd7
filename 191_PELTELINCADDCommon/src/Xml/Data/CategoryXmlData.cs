/*
 * Describes one node of a category tree for XML serialization. Each node carries a name attribute,
 * nested sub-categories of the same type and its own list of items.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Resources;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    public class CategoryXmlData
    {
        [XmlAttribute("Name")]
        public string Category { get; set; } = "";
        [XmlElement("SubCategory")]
        public List<CategoryXmlData> SubCategories = new List<CategoryXmlData>();
        [XmlElement("Item")]
        public List<ItemXmlData> Items = new List<ItemXmlData>();
    }
}
