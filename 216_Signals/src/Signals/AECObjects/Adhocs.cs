/*
 * Holds a list that serializes as repeated Adhoc elements, with no enclosing list element.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Signals.AECObjects
{
    public class Adhocs
    {
        [XmlElement("Adhoc")]
        public List<Adhoc> adhoc { get; set; }
    }
}
