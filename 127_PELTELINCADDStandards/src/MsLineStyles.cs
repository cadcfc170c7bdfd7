namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using Domain;

    /// <summary>
    /// standards MicroStation line styles class.
    /// </summary>
    public class MsLineStyles
    {
        /// <summary>
        /// This routine gets data from the certified standards for MicroStation line styles into
        ///  a list.
        /// </summary>
        /// <returns>
        /// Returns a list of MicroStation line styles.
        /// </returns>
        public static List<MsLineStyleData> GetMsLineStyles()
        {
            // Get the CADD Standards lookup XML file path
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // The lookup file is read and parsed again on each call, with no caching.
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // An absent MsLineStyles section gives an empty list; ToList runs the query before the
            // method returns.
            List<MsLineStyleData> msLineStyles = (from xElement1 in xElementRoot.Elements("MsLineStyles").Elements("MsLineStyle")
                                                 select new MsLineStyleData()
                                                 {
                                                     // Each MsLineStyle needs a LineStyleName attribute
                                                     // and a Description element, or a
                                                     // NullReferenceException is thrown.
                                                     LineStyleName = xElement1.Attribute("LineStyleName").Value,
                                                     Description = xElement1.Element("Description").Value,
                                                 }).ToList();
            return msLineStyles;
        }
    }
}
