/*
 * Root object for XmlSerializer: a PayItemReference element whose repeated PayItem children fill
 * payItems.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace Common.AECObjects
{
    [XmlRootAttribute("PayItemReference")]
	[Serializable()]
    public class AECMergeDatabase
	{
		
		[XmlElement("PayItem")]
		public List<PayItem> payItems { get; set; }
    }
}
