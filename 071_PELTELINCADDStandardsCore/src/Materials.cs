/*
 * Loads the lookup XML from disk on each call and maps every Materials/Material entry to a
 * MaterialData, copying its MaterialName attribute and Description text.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Core.Domain;

namespace PELTELIN.CADD.Standards.Core
{
    public class Materials
    {
        public static List<MaterialData> GetMaterials()
        {
            var standardsLookupFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var doc = XElement.Load(standardsLookupFilePath);

            // Any entry lacking either the attribute or the element throws NullReferenceException,
            // and no partial list is returned.
            var materials = doc.Elements("Materials").Elements("Material").Select(xElement1 =>
                              new MaterialData
                                  {
                                      MaterialName = xElement1.Attribute("MaterialName").Value,
                                      Description = xElement1.Element("Description").Value,
                                  }).ToList();
            return materials;
        }
    }
}
