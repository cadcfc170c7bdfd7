namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using Domain;

    /// <summary>
    /// standards C3D Line Type class.
    /// </summary>
    public class C3DLineTypes
    {
        /// <summary>
        /// This routine gets data from the certified standards for Civil 3D line types into
        ///  a list.
        /// </summary>
        /// <returns>
        /// Returns a list of C3D line types.
        /// </returns>
        public static List<C3DLineTypeData> GetC3DLineTypes()
        {
            // Get the CADD Standards lookup XML file path
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // The lookup file is reloaded from disk on each call; nothing is cached between calls.
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // A missing C3DLineTypes section gives an empty list, and ToList runs the query before
            // returning.
            List<C3DLineTypeData> line3DTypes = (from xElement1 in xElementRoot.Elements("C3DLineTypes").Elements("C3DLineType")
                                                 select new C3DLineTypeData()
                                                 {
                                                     // LineTypeName is read as an attribute and
                                                     // Description as a child element; if either is
                                                     // missing, a NullReferenceException is thrown.
                                                     LineTypeName = xElement1.Attribute("LineTypeName").Value,
                                                     Description = xElement1.Element("Description").Value,
                                                 }).ToList();
            return line3DTypes;
        }
    }
}
