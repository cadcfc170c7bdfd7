namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;

    using PELTELIN.CADD.Standards.Domain;

    /// <summary>
    /// standards DGN library class.
    /// </summary>
    public class DgnLibraries
    {
        /// <summary>
        /// This routine gets data from the certified standards for DGN libraries into
        ///  a list.
        /// </summary>
        /// <returns>
        /// Returns a list of DGN libraries.
        /// </returns>
        public static List<DgnLibraryData> GetDgnLibraries()
        {
            // Get the CADD Standards lookup XML file path
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // The whole lookup file is loaded from disk on every call, so each call sees current
            // file contents but repeats the full parse.
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // ToList forces the query to run now, so a missing element or a bad boolean throws
            // here and not later in the caller.
            List<DgnLibraryData> dgnLibraries = (from xElement1 in xElementRoot.Elements("DgnLibraries").Elements("DgnLibrary")
                                                 select new DgnLibraryData()
                                                 {
                                                     // FileName must be an attribute and each flag a
                                                     // child element; a missing attribute or element
                                                     // throws NullReferenceException.
                                                     FileName = xElement1.Attribute("FileName").Value,
                                                     Description = xElement1.Element("Description").Value,
                                                     IsLevelLibrary = XmlConvert.ToBoolean(xElement1.Element("IsLevelLibrary").Value),
                                                     IsMaterialLibrary = XmlConvert.ToBoolean(xElement1.Element("IsMaterialLibrary").Value),
                                                     IsStyleLibrary = XmlConvert.ToBoolean(xElement1.Element("IsStyleLibrary").Value),
                                                 }).ToList();
            // An absent DgnLibraries section yields an empty list, not null.
            return dgnLibraries;
        }
    }
}
