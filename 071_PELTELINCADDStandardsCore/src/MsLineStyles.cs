/*
 * Loads the lookup XML from disk on each call and turns every MsLineStyles/MsLineStyle entry into
 * an MsLineStyleData holding its LineStyleName attribute and Description text, in document order.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Core.Domain;

namespace PELTELIN.CADD.Standards.Core
{
    public class MsLineStyles
    {
        public static List<MsLineStyleData> GetMsLineStyles()
        {
            var standardsLookupFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var doc = XElement.Load(standardsLookupFilePath);

            // A missing MsLineStyles section yields an empty list, while a missing attribute or
            // Description element throws NullReferenceException.
            var msLineStyles = doc.Elements("MsLineStyles").Elements("MsLineStyle").Select(xElement1 =>
                              new MsLineStyleData
                                  {
                                      LineStyleName = xElement1.Attribute("LineStyleName").Value,
                                      Description = xElement1.Element("Description").Value,
                                  }).ToList();
            return msLineStyles;
        }
    }
}
