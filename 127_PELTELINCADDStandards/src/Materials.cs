namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;

    using PELTELIN.CADD.Standards.Domain;

    /// <summary>
    /// standards materials class.
    /// </summary>
    public class Materials
    {
        /// <summary>
        /// This routine gets data from the certified standards for materials into a list.
        /// </summary>
        /// <returns>
        /// Returns a list of materials.
        /// </returns>
        public static List<MaterialData> GetMaterials()
        {
            // Get the CADD Standards lookup XML file path
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // The lookup file is reloaded from disk on each call.
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // An absent Materials section gives an empty list, and ToList runs the query
            // immediately.
            List<MaterialData> materials = (from xElement1 in xElementRoot.Elements("Materials").Elements("Material")
                                                 select new MaterialData()
                                                 {
                                                     // Each Material needs a MaterialName attribute and a
                                                     // Description element, or a NullReferenceException
                                                     // is thrown.
                                                     MaterialName = xElement1.Attribute("MaterialName").Value,
                                                     Description = xElement1.Element("Description").Value,
                                                 }).ToList();
            return materials;
        }
    }
}
