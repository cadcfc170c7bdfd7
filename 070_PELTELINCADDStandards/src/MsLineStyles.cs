/*
 * Loads the standards lookup XML file that Utilities locates, reading it afresh per call. Each
 * MsLineStyle element under MsLineStyles becomes an MsLineStyleData holding its LineStyleName
 * attribute and Description text.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    public class MsLineStyles
    {
        public static List<MsLineStyleData> GetMsLineStyles()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // Missing either part throws NullReferenceException. An absent MsLineStyles section
            // yields an empty list.
            var lineStyles =
                standardsXml.Elements("MsLineStyles")
                    .Elements("MsLineStyle")
                    .Select(xElement1 => new MsLineStyleData
                    {
                        LineStyleName = xElement1.Attribute("LineStyleName").Value,
                        Description = xElement1.Element("Description").Value

                    }).ToList();

            return lineStyles;
        }
    }
}
