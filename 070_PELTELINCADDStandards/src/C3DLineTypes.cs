/*
 * Reads the C3DLineType entries of the standards lookup XML file, which Utilities locates and
 * which is reloaded on every call, into a list of C3DLineTypeData.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    public class C3DLineTypes
    {
        public static List<C3DLineTypeData> GetC3DLineTypes()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // An entry without the LineTypeName attribute or the Description element throws
            // NullReferenceException at .Value. A root with no C3DLineTypes section gives an empty
            // list.
            var lineTypes =
                standardsXml.Elements("C3DLineTypes")
                    .Elements("C3DLineType")
                    .Select(xElement1 => new C3DLineTypeData
                    {
                        LineTypeName = xElement1.Attribute("LineTypeName").Value,
                        Description = xElement1.Element("Description").Value
                    }).ToList();

            return lineTypes;
        }
        
    }
}
