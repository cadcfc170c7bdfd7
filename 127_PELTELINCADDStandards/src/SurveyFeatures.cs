namespace PELTELIN.CADD.Standards
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;

    using Domain;

    /// <summary>
    /// standards survey feature class.
    /// </summary>
    public class SurveyFeatures
    {
        /// <summary>
        /// This routine gets data from the certified standards for survey features into
        ///  a list.
        /// </summary>
        /// <returns>
        /// Returns a list of survey features.
        /// </returns>
        public static List<SurveyFeatureData> GetSurveyFeatures()
        {
            // This is the same lookup file as the other readers, and it is parsed again here.
            string standardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement xElementRoot = XElement.Load(standardsFilePath);
            // An absent SurveyFeatures section returns an empty list; ToList parses every entry
            // now.
            List<SurveyFeatureData> surveyFeatures = (from xElement in xElementRoot.Elements("SurveyFeatures").Elements("SurveyFeature")
                                                      select new SurveyFeatureData()
                                               {
                                                   // FeatureCode is an attribute, while FeatureZone,
                                                   // IsLinear and IsPoint must be child elements; a
                                                   // missing one throws NullReferenceException, and a
                                                   // non-boolean flag throws FormatException.
                                                   FeatureCode = xElement.Attribute("FeatureCode").Value,
                                                   FeatureZone = xElement.Element("FeatureZone").Value,
                                                   IsLinear = System.Xml.XmlConvert.ToBoolean(xElement.Element("IsLinear").Value),
                                                   IsPoint = System.Xml.XmlConvert.ToBoolean(xElement.Element("IsPoint").Value),
                                               }).ToList();
            return surveyFeatures;
        }
    }
}
