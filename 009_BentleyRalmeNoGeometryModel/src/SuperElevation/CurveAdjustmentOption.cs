/*
 * Describes how one pair of curves is adjusted. It holds a transition gap, a minimum curve
 * distance, an adjustment type and, for custom adjustments, lists of variables and adjusted
 * overlap stations. It is built either from values or by reading an XML element. CreateXmlElement
 * writes it back and hands each list item to that item's own CreateXmlElement. When reading, the
 * curve type is taken from the element name; when writing, the curve type chooses the element
 * name.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class CurveAdjustmentOption
    {
        private XmlElement m_xmlElement;
        private double m_minimumTransitionGap = 0.0;
        private List<Variable> m_customVariables = new List<Variable>();
        private List<AdjustedOverlapStation> m_customOverlapStations = new List<AdjustedOverlapStation>();
        private CurveAdjustmentOptionType m_curveType;
        /// <summary>
        /// Default used when the minimumCurveDistance attribute is missing or empty; the value
        /// constructors never change it.
        /// </summary>
        private double m_minimumCurveDistance = 100000.0;
        private string m_adjustmentType = "";
        private string m_description = "";

        public CurveAdjustmentOption(CurveAdjustmentOptionType curveType, double minGap, string type, string desc, List<Variable> vars, List<AdjustedOverlapStation> aos)
        {
            m_curveType = curveType;
            m_minimumTransitionGap = minGap;
            m_adjustmentType = type;
            m_description = desc;
            // A null list leaves the empty default. A non-null list is stored by reference, so the
            // caller and this object share the same list object.
            if (vars != null)
            {
                m_customVariables = vars;
            }
            if (aos != null)
            {
                m_customOverlapStations = aos;
            }
        }
        public CurveAdjustmentOption()
        {
            m_minimumTransitionGap = 0.0;
        }
        public CurveAdjustmentOption(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;
            // Any other element name leaves the curve type at the enum's default value.
            if (m_xmlElement.LocalName == "CurveCurveAdjustmentOption")
            {
                m_curveType = CurveAdjustmentOptionType.CurveCurve;
            }
            string gapValue = m_xmlElement.GetAttribute("minimumTransitionGap");
            // GetAttribute returns an empty string for a missing attribute, so the length check is
            // what keeps the 0.0 default.
            if (gapValue != null && gapValue.Length > 0)
            {
                this.m_minimumTransitionGap = FormattingHelper.ConvertToDouble(gapValue);
            }
            string str = m_xmlElement.GetAttribute("minimumCurveDistance");
            if (str != null && str.Length > 0)
            {
                this.m_minimumCurveDistance = FormattingHelper.ConvertToDouble(str);
            }
            this.m_adjustmentType = m_xmlElement.GetAttribute("adjustmentType");
            this.m_description = m_xmlElement.GetAttribute("description");
            // Child Variable and AdjustedOverlapStation elements are read only for the "Custom"
            // adjustment type; for any other type both lists stay empty. Only direct children are
            // examined, matched on their qualified node name, and other nodes such as text or
            // comments are skipped.
            if (m_adjustmentType == "Custom")
            {
                foreach (XmlNode node in m_xmlElement.ChildNodes)
                {
                    if (node.Name == "Variable")
                    {
                        Variable var = new Variable(node as XmlElement);
                        m_customVariables.Add(var);
                    }
                    else if (node.Name == "AdjustedOverlapStation")
                    {
                        AdjustedOverlapStation aos = new AdjustedOverlapStation(node as XmlElement);
                        m_customOverlapStations.Add(aos);
                    }
                }
            }
        }

        public string AdjustmentType
        {
            get
            {
                return m_adjustmentType;
            }
        }
        public CurveAdjustmentOptionType CurveType
        {
            get
            {
                return m_curveType;
            }
        }
        public string Description
        {
            get
            {
                return m_description;
            }
        }
        public double MinimumTransitionGap
        {
            get
            {
                return this.m_minimumTransitionGap;
            }
        }
        public double MinimumCurveDistance
        {
            get
            {
                return this.m_minimumCurveDistance;
            }
        }
        public List<Variable> CustomVariables
        {
            get
            {
                return this.m_customVariables;
            }
        }
        public List<AdjustedOverlapStation> AdjustedOverlapStations
        { 
            get
            {
                return this.m_customOverlapStations;
            }
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            // Every curve type other than CurveCurve is written as a reverse-curve option.
            string elementName = (m_curveType == CurveAdjustmentOptionType.CurveCurve) ? "CurveCurveAdjustmentOption" : "ReverseCurveAdjustmentOption";
            XmlElement optionElem = doc.CreateElement(elementName, "OpenRoads");

            // Only adjustmentType and minimumTransitionGap are written as attributes; description
            // and minimumCurveDistance are not. The child lists are written whatever the
            // adjustment type is.
            XmlAttribute attribute = doc.CreateAttribute("adjustmentType");
            attribute.Value = m_adjustmentType;
            optionElem.Attributes.Append(attribute);

            attribute = doc.CreateAttribute("minimumTransitionGap");
            attribute.Value = FormattingHelper.FormatDoubleForXml(this.m_minimumTransitionGap);
            optionElem.Attributes.Append(attribute);

            foreach (Variable var in m_customVariables)
            {
                XmlElement varElem = var.CreateXmlElement(doc);
                optionElem.AppendChild(varElem);
            }

            foreach (AdjustedOverlapStation aos in m_customOverlapStations)
            {
                XmlElement aosElem = aos.CreateXmlElement(doc);
                optionElem.AppendChild(aosElem);
            }

            return optionElem;
        }
    }
}
