/*
 * Reads the standards lookup XML file anew on each call and returns one DgnLibraryData per
 * DgnLibrary entry under the root's DgnLibraries element, in file order, with the three library
 * kinds as flags.
 */
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Collections.Generic;

using PELTELIN.CADD.Standards.Core.Domain;

namespace PELTELIN.CADD.Standards.Core
{
	public class DgnLibraries
	{
		#region Methods
		public static List<DgnLibraryData> GetDgnLibraries()
		{
			string filePath = Utilities.GetStandardsLookupXmlFilePath();
			var xmlFile = XElement.Load(filePath);
			var dgnLibraries = xmlFile.Elements("DgnLibraries")
				.Elements("DgnLibrary")
				.Select(xElement1 => new DgnLibraryData
				{
					FileName = xElement1.Attribute("FileName").Value,
					Description = xElement1.Element("Description").Value,
					IsLevelLibrary = XmlConvert.ToBoolean(xElement1.Element("IsLevelLibrary").Value),
					IsMaterialLibrary = XmlConvert.ToBoolean(xElement1.Element("IsMaterialLibrary").Value),
					IsStyleLibrary = XmlConvert.ToBoolean(xElement1.Element("IsStyleLibrary").Value)
				}).ToList();

			return dgnLibraries;
		}
		#endregion
	}
}
