/*
 * Holds the unit name taken from the units attribute of a UnitOfMeasure element.
 */
using System.Xml.Serialization;

namespace Signals.AECObjects
{
    public class UnitOfMeasure
    {
        [XmlAttribute]
        public string units { get; set; }
    }
}
