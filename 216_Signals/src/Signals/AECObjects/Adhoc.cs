/*
 * A name/value pair held in the Name and Value XML attributes of one Adhoc element.
 */
using System.Xml.Serialization;

namespace Signals.AECObjects
{
    public class Adhoc
    {
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public string Value { get; set; }
    }
}
