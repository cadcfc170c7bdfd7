/*
 * Loads the standards lookup XML file located by Utilities, on every call. Each SurveyFeature
 * element under SurveyFeatures becomes a SurveyFeatureData with its FeatureCode attribute,
 * FeatureZone text and IsLinear and IsPoint flags.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards
{
    public class SurveyFeatures
    {
        public static List<SurveyFeatureData> GetSurveyFeatures()
        {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            XElement standardsXml = XElement.Load(standardsLookupXmlFilePath);

            // The two flags are parsed independently by XmlConvert.ToBoolean, so both or neither
            // may be true. Text other than true, false, 1 or 0 throws FormatException.
            var dgnLibraries =
                standardsXml.Elements("SurveyFeatures")
                    .Elements("SurveyFeature")
                    .Select(xElement => new SurveyFeatureData
                    {
                        FeatureCode = xElement.Attribute("FeatureCode").Value,
                        FeatureZone = xElement.Element("FeatureZone").Value,
                        IsLinear = XmlConvert.ToBoolean(xElement.Element("IsLinear").Value),
                        IsPoint = XmlConvert.ToBoolean(xElement.Element("IsPoint").Value)

                    }).ToList();

            return dgnLibraries;
        }

    }
}
