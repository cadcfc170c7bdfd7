/*
 * Loads the standards lookup XML file found by Utilities on each call. Each Rule element under
 * Rules becomes a RuleData with its RuleName attribute, Description text and Inactive flag.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    internal class Rules
    {
        public static List<RuleData> GetRules()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // Inactive must parse with XmlConvert.ToBoolean (true, false, 1 or 0), or a
            // FormatException is thrown.
            var rules =
                standardsXml.Elements("Rules")
                    .Elements("Rule")
                    .Select(xElement1 => new RuleData
                    {
                        RuleName = xElement1.Attribute("RuleName").Value,
                        Description = xElement1.Element("Description").Value,
                        Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)

                    }).ToList();

            return rules;
        }
    }
}
