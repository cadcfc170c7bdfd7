/*
 * Loads the standards lookup XML file that Utilities locates, on every call. Each Material element
 * under Materials is copied into a MaterialData with its MaterialName attribute and Description
 * text.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    public class Materials
    {
        public static List<MaterialData> GetMaterials()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // A Material lacking either part throws NullReferenceException at .Value.
            var materials =
                standardsXml.Elements("Materials")
                    .Elements("Material")
                    .Select(xElement1 => new MaterialData
                    {
                        MaterialName = xElement1.Attribute("MaterialName").Value,
                        Description = xElement1.Element("Description").Value           
                    }).ToList();

            return materials;
        }
    }
}
