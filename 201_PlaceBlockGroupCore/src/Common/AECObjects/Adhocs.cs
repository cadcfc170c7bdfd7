/*
 * Wraps a list of Adhoc entries, each serialized as a repeated Adhoc element.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    public class Adhocs
    {
        [System.Xml.Serialization.XmlElementAttribute("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
    }
}
