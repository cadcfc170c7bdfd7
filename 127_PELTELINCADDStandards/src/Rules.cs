namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq; 
    using Domain;
    using System.Xml;

    /// <summary>
    /// standards rules class.
    /// </summary>
    internal class Rules
    {
        /// <summary>
        /// This routine gets data from the certified standards for rules into a list.
        /// </summary>
        /// <returns>
        /// Returns a list of rules.
        /// </returns>
        public static List<RuleData> GetRules()
        {
            // Get the CADD Standards lookup XML file path
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // The lookup file is reloaded from disk for every call.
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // An absent Rules section gives an empty list, and every entry is parsed before the
            // method returns.
            List<RuleData> rules = (from xElement1 in xElementRoot.Elements("Rules").Elements("Rule")
                                                 select new RuleData()
                                                 {
                                                     // Inactive must hold an XML boolean ("true",
                                                     // "false", "1" or "0"); any other text makes
                                                     // XmlConvert throw FormatException.
                                                     RuleName = xElement1.Attribute("RuleName").Value,
                                                     Description = xElement1.Element("Description").Value,
                                                     Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value),
                                                 }).ToList();
            return rules;
        }
    }
}
