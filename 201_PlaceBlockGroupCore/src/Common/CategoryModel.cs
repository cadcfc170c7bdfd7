/*
 * Tree model of the pay item catalogue read from XML. Each Category holds nested Category elements
 * and PayItem elements, and each PayItem carries its Attributes. PayitemDatabase walks this tree
 * to find items.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace Common
{
    public class Category
    {
        [XmlAttribute()]
        public string Title { get; set; }
        [XmlAttribute()]
        public string Icon { get; set; }
        [XmlAttribute()]
        public string Description { get; set; }
        [XmlElement("Category")]
        public List<Category> Categories { get; set; }
        [XmlElement("PayItem")]
        public List<PayItem> PayItems { get; set; }
    }
    public class PayItem
    {
        [XmlAttribute()]
        public string Icon { get; set; }
        [System.Xml.Serialization.XmlElement("Attributes")]
        public Common.Attributes attributes { get; set; }
        /// <summary>
        /// Falls back to an empty string when no Attributes element was read.
        /// </summary>
        public string Description
        {
            get
            {
                if (attributes != null)
                    return attributes.Description;
                return string.Empty;
            }
        }
        public override string ToString()
        {
            return attributes.Description;
        }
    }

    public class NonePayItem : PayItem
    {
        /// <summary>
        /// Shows as a blank entry wherever items are listed through ToString.
        /// </summary>
        public override string ToString()
        {
            return string.Empty;
        }
    }
}
