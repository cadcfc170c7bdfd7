/*
 * Serializable XML root named PayItemReference, in which each PayItem child element becomes one
 * entry of payItems.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Signals.AECObjects
{
    [Serializable()]
    [XmlRoot("PayItemReference")]
    public class AECMergeDatabase
    {
        [XmlElement("PayItem")]
        public List<PayItem> payItems { get; set; }
    }
}
