/*
 * Loads the standards lookup XML file, found through Utilities and reread on every call. Each
 * DgnLibrary element under DgnLibraries becomes a DgnLibraryData with its file name, description
 * and three library-kind flags.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    public class DgnLibraries
    {
        public static List<DgnLibraryData> GetDgnLibraries()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // Each flag goes through XmlConvert.ToBoolean, which accepts only true, false, 1 or 0
            // and throws FormatException on other text. A missing attribute or child element
            // throws NullReferenceException.
            var dgnLibraries =
                standardsXml.Elements("DgnLibraries")
                    .Elements("DgnLibrary")
                    .Select(xElement => new DgnLibraryData
                    {
                        FileName = xElement.Attribute("FileName").Value,
                        Description = xElement.Element("Description").Value,
                        IsLevelLibrary = XmlConvert.ToBoolean(xElement.Element("IsLevelLibrary").Value),
                        IsMaterialLibrary = XmlConvert.ToBoolean(xElement.Element("IsMaterialLibrary").Value),
                        IsStyleLibrary = XmlConvert.ToBoolean(xElement.Element("IsStyleLibrary").Value)
                    }).ToList();

            return dgnLibraries;
        }
    }
}
