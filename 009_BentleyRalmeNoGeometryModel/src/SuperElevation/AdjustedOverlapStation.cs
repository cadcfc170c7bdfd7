/*
 * Holds one adjusted overlap station record: a type, an optional description and an equation text.
 * It is either read from an XML element or built from values, and is written back as an element in
 * the OpenRoads namespace. Both constructors normalize the equation the same way, so a loaded
 * value and one built in code compare alike. The curve type is set only by the value constructor
 * or the setter; it is neither read from XML nor written to it.
 */
using System;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class AdjustedOverlapStation
    {
        private XmlElement m_xmlElement;
        private string m_curveType = "";
        private string m_type = "";
        private string m_description = "";
        private string m_equation = "";

        public AdjustedOverlapStation(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;
            m_type = m_xmlElement.GetAttribute("type");
            m_description = m_xmlElement.GetAttribute("description");
            m_equation = m_xmlElement.GetAttribute("equation");
            double doubleValue = 0.0;
            // Only equation text that contains a dot and parses wholly as a number is rewritten
            // through FormatDoubleForXml. Expressions and integer text such as "5" stay as given.
            if (m_equation.Contains(".") && FormattingHelper.CheckIfDoubleAndGetValue(m_equation, out doubleValue))
            {
                m_equation = FormattingHelper.FormatDoubleForXml(doubleValue);
            }
        }
        public AdjustedOverlapStation(string curveType, string type, string description, string equation)
        {
            m_curveType = curveType;
            m_type = type;
            m_description = description;
            m_equation = equation;
            double doubleValue = 0.0;
            if (m_equation.Contains(".") && FormattingHelper.CheckIfDoubleAndGetValue(m_equation, out doubleValue))
            {
                m_equation = FormattingHelper.FormatDoubleForXml(doubleValue);
            }
        }

        public string CurveType
        {
            get
            {
                return m_curveType;
            }
            set
            {
                m_curveType = value;
            }
        }
        public string AdjustedStationType
        {
            get
            {
                return m_type;
            }
        }
        public string Description
        {
            get
            {
                return m_description;
            }
        }
        public string Equation
        {
            get
            {
                return m_equation;
            }
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement os = doc.CreateElement("AdjustedOverlapStation", "OpenRoads");
            XmlAttribute attribute = doc.CreateAttribute("type");
            attribute.Value = m_type;
            os.Attributes.Append(attribute);
            // Type and equation are always written, even when empty. Description is left out when
            // null or empty, so a reloaded object reads it back as "".
            if (!string.IsNullOrEmpty(m_description))
            {
                attribute = doc.CreateAttribute("description");
                attribute.Value = m_description;
                os.Attributes.Append(attribute);
            }
            attribute = doc.CreateAttribute("equation");
            attribute.Value = FormattingHelper.FormatEquationForXml(m_equation);
            os.Attributes.Append(attribute);
            return os;
        }
    }
}
