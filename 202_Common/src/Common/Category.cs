/*
 * Models one node of a nested category tree: title, icon and description attributes, plus child
 * categories and pay items as repeated elements.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common
{
    public class Category
    {
        [XmlAttribute]
        public string Title { get; set; }

        [XmlAttribute]
        public string Icon { get; set; }

        [XmlAttribute]
        public string Description { get; set; }

        [XmlElement("Category")]
        public List<Category> Categories { get; set; }

        [XmlElement("PayItem")]
        public List<PayItem> PayItems { get; set; }
    }
}
