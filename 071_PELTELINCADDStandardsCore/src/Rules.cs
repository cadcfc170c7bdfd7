/*
 * Loads the lookup XML from disk on every call and maps each Rules/Rule entry to a RuleData; with
 * no access modifier the class is internal to this assembly.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Core.Domain;

namespace PELTELIN.CADD.Standards.Core
{
    class Rules
    {
        public static List<RuleData> GetRules()
        {
            var standardsLookupFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var doc = XElement.Load(standardsLookupFilePath);

            var rules = doc.Elements("Rules").Elements("Rule").Select(xElement1 =>
                                                                                 new RuleData
                                                                                 {
                                                                                     RuleName = xElement1.Attribute("RuleName").Value,
                                                                                     Description = xElement1.Element("Description").Value,
                                                                                     Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value),
                                                                                 }
                                   ).ToList();
            return rules;
        }
    }
}
