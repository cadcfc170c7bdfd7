/*
 * Name/value pair read from and written to the XML attributes of one Adhoc element.
 */
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class Adhoc
    {
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Name { get; set; }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Value { get; set; }
    }
}
