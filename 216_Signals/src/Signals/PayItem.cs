/*
 * Deserializes from XML a pay item that has an icon attribute and an attributes block; its
 * description is its display text.
 */
using System.Xml.Serialization;
using Common;

namespace Signals
{
    public class PayItem
    {
        [XmlAttribute()]
        public string Icon { get; set; }

        [XmlElement("Attributes")]
        public Attributes attributes { get; set; }

        public override string ToString()
        {
            return attributes.Description;
        }
    }
}
