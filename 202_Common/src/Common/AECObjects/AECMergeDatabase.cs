/*
 * Holds the pay items read from an XML document whose root element is PayItemReference.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    [Serializable]
    [XmlRootAttribute("PayItemReference")]
    public class AECMergeDatabase
    {
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }
}
