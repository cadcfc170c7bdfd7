/*
 * Wraps a list of Adhoc entries, each serialized as an Adhoc element.
 */
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public System.Collections.Generic.List<Adhoc> adhoc { get; set; }
    }
}
