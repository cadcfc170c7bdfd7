/*
 * Reads the parameters for a sight-distance calculation from the attributes of one XML element and
 * exposes them as read-only properties. Each numeric attribute, when present and non-empty,
 * overrides a field initializer. Attributes that have no initializer stay at zero when absent. The
 * road category comes from a fixed set of attribute strings, and the calculation method chooses
 * the fallback when the string is missing or not recognised. Everything is read once in the
 * constructor, and the properties do no further parsing.
 */
using System;
using System.Globalization;
using System.Xml;

using Bentley.TerrainModelNET;
using Bentley.RalmeNo.GeometryModel.SightVisibility;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    public class StandardVariablesXML
    {
        /// <summary>
        /// These strings are the only recognised values of the roadCategory attribute; matching is
        /// exact and case-sensitive.
        /// </summary>
        private const string XML_Attribute_URBAN = "Urban";
        private const string XML_Attribute_HIGHSPEED = "ExtraUrban";
        private const string XML_Attribute_2Lanes = "2lanes";
        private const string XML_Attribute_3lanes2lanes = "3lanes2lanes";
        private const string XML_Attribute_2x2 = "2x2";

        private XmlElement m_xmlElement;
        /// <summary>
        /// These initial values are used whenever the matching attribute is missing or empty.
        /// </summary>
        private double m_ro = 1.15, m_cx = 0.35, m_S = 2.1;
        private double m_m = 1250.0;
        /// <summary>
        /// m_Res and m_t have no initializer, so they are zero unless their attributes are set, and
        /// the same holds for m_maxCoefficientOfDeceleration, m_gradeThreshold and
        /// m_roundingMultiple.
        /// </summary>
        private double m_Res, m_t;
        private double m_V_interval = 0.1;
        private double m_gravityConstant = 9.81;
        private double m_coefficientOfDeceleration = 0.36;
        private double m_maxCoefficientOfDeceleration;
        private double m_reactionTime = 2.5;
        private double m_gradeThreshold;
        private int m_roundingMultiple;
        /// <summary>
        /// Starts as ExtraUrban, which stays in place for methods other than the two handled below
        /// when no known category is given.
        /// </summary>
        private RoadCategory m_roadCategory = RoadCategory.ExtraUrban;
        public StandardVariablesXML(XmlElement xmlElement, SightDistanceMethod method)
        {
            m_xmlElement = xmlElement;

            // GetAttribute returns an empty string for a missing attribute, so the length test is
            // what keeps the default. Parsing uses the invariant culture, so "2.5" reads as two
            // and a half regardless of locale, and unparsable text throws a FormatException.
            string value = m_xmlElement.GetAttribute("ro");
            if (null != value && value.Length > 0)
                m_ro = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("cx");
            if (null != value && value.Length > 0)
                m_cx = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("S");
            if (null != value && value.Length > 0)
                m_S = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("m");
            if (null != value && value.Length > 0)
                m_m = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("Res");
            if (null != value && value.Length > 0)
                m_Res = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("t");
            if (null != value && value.Length > 0)
                m_t = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("V_interval");
            if (null != value && value.Length > 0)
                m_V_interval = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("gravityConstant");
            if (null != value && value.Length > 0)
                m_gravityConstant = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("coefficientOfDeceleration");
            if (null != value && value.Length > 0)
                m_coefficientOfDeceleration = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("maxCoefficientOfDeceleration");
            if (null != value && value.Length > 0)
                m_maxCoefficientOfDeceleration = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("reactionTime");
            if (null != value && value.Length > 0)
                m_reactionTime = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("gradeThreshold");
            if (null != value && value.Length > 0)
                m_gradeThreshold = Convert.ToDouble(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("roundingMultiple");
            // Parsed as an integer, so a value such as "2.5" throws instead of being rounded.
            if (null != value && value.Length > 0)
                m_roundingMultiple = Convert.ToInt32(value, CultureInfo.InvariantCulture);

            value = m_xmlElement.GetAttribute("roadCategory");
            if (null != value && value.Length > 0)
            {
                // For example, roadCategory="2x2" gives Lanes2x2. An unknown string such as
                // "Rural" gives ExtraUrban for Italian_SSD, Lanes2 for French_ARP_SSD, and leaves
                // ExtraUrban for any other method.
                switch (value)
                {
                    case XML_Attribute_URBAN:
                        m_roadCategory = RoadCategory.Urban;
                        break;
                    case XML_Attribute_HIGHSPEED:
                        m_roadCategory = RoadCategory.ExtraUrban;
                        break;
                    case XML_Attribute_2Lanes:
                        m_roadCategory = RoadCategory.Lanes2;
                        break;
                    case XML_Attribute_3lanes2lanes:
                        m_roadCategory = RoadCategory.Lanes3lanes2;
                        break;
                    case XML_Attribute_2x2:
                        m_roadCategory = RoadCategory.Lanes2x2;
                        break;
                    default:
                        if (method == SightDistanceMethod.Italian_SSD)
                            m_roadCategory = RoadCategory.ExtraUrban;
                        else
                        {
                            if (method == SightDistanceMethod.French_ARP_SSD)
                                m_roadCategory = RoadCategory.Lanes2;
                        }
                        break;
                }
            }
            else
            {
                // The same method-based fallback as the switch's default branch, used when the
                // attribute is missing or empty.
                if (method == SightDistanceMethod.Italian_SSD)
                    m_roadCategory = RoadCategory.ExtraUrban;
                else
                {
                    if (method == SightDistanceMethod.French_ARP_SSD)
                        m_roadCategory = RoadCategory.Lanes2;
                }
            }



        }
        /// <summary>
        /// The properties only return the values fixed by the constructor; there are no setters.
        /// </summary>
        public double Ro
        {
            get { return m_ro; }
        }
        public double Cx
        {
            get { return m_cx; }
        }
        public double S
        {
            get { return m_S; }
        }
        public double M
        {
            get { return m_m; }
        }
        public double Res
        {
            get { return m_Res; }
        }
        public double t
        {
            get { return m_t; }
        }
        public double V_interval
        {
            get { return m_V_interval; }
        }
        public double GravityConstant
        {
            get { return m_gravityConstant; }
        }
        public double CoefficientOfDeceleration
        {
            get { return m_coefficientOfDeceleration; }
        }
        public double MaxCoefficientOfDeceleration
        {
            get { return m_maxCoefficientOfDeceleration; }
        }
        public double ReactionTime
        {
            get { return m_reactionTime; }
        }
        public double GradeThreshold
        {
            get { return m_gradeThreshold; }
        }
        public int RoundingMultiple
        {
            get { return m_roundingMultiple; }
        }
        public RoadCategory RoadCategory
        {
            get { return m_roadCategory; }
        }
    }
}
