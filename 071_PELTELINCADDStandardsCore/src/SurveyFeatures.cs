/*
 * Loads the lookup XML from disk on every call and maps each SurveyFeatures/SurveyFeature entry to
 * a SurveyFeatureData, taking FeatureCode from an attribute and the rest from child elements.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Core.Domain;

namespace PELTELIN.CADD.Standards.Core
{
    public class SurveyFeatures
    {
        public static List<SurveyFeatureData> GetSurveyFeatures()
        {
            var standardsLookupFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var doc = XElement.Load(standardsLookupFilePath);

            var surveyFeatures = doc.Elements("SurveyFeatures").Elements("SurveyFeature").Select(xElement =>
                              new SurveyFeatureData
                              {
                                  FeatureCode = xElement.Attribute("FeatureCode").Value,
                                  FeatureZone = xElement.Element("FeatureZone").Value,
                                  IsLinear = XmlConvert.ToBoolean(xElement.Element("IsLinear").Value),
                                  IsPoint = XmlConvert.ToBoolean(xElement.Element("IsPoint").Value),
                              }).ToList();
            return surveyFeatures;
        }
    }
}
