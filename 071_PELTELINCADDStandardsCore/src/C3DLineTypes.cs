/*
 * Reads the standards lookup XML file anew on each call and returns one C3DLineTypeData per
 * C3DLineType entry, in file order.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace PELTELIN.CADD.Standards.Core
{
	public class C3DLineTypes
	{
		#region Methods
		public static List<Domain.C3DLineTypeData> GetC3DLineTypes()
		{
			var filePath = Utilities.GetStandardsLookupXmlFilePath();
			var xmlFile = XElement.Load(filePath);
			// Only C3DLineTypes elements directly under the root are searched; an entry with no
			// LineTypeName attribute or no Description element throws.
			var c3dLineTypes = xmlFile.Elements("C3DLineTypes")
				.Elements("C3DLineType")
				.Select(xElement1 => new Domain.C3DLineTypeData
				{
					LineTypeName = xElement1.Attribute("LineTypeName").Value,
					Description = xElement1.Element("Description").Value,
				}).ToList();

			return c3dLineTypes;
		}
		#endregion
	}
}
