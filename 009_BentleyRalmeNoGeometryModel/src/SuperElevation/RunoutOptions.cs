/*
 * Holds whether the runout has a fixed length and what that length is, read from and written to a
 * RunoutOptions XML element. The length is parsed only when isFixedLength is exactly "true".
 * Otherwise the object keeps false and 0.0. Writing always emits both attributes, lowercase
 * booleans and invariant-culture numbers, which the XML constructor reads back.
 */
using System;
using System.Linq;
using System.Xml;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Geometry.ScalableMesh;

using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.GraphicalFilters;
using Bentley.RalmeNo.Objects.RoadSection;
using Bentley.RalmeNo.Objects.CadSystem;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Dgn;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Objects.GeometricModel;

using Bentley.RalmeNo.Model.Serialization.Xml;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.DomainModel.Superelevation;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class RunoutOptions
    {
        /// <summary>
        /// The two attribute names used in the XML, exposed through OptionNames.
        /// </summary>
        private string[] m_optionNames = new string[2] { "isFixedLength", "length" };
        private XmlElement m_xmlElement;
        private bool m_isFixedLength = false;
        private double m_length = 0.0;

        public RunoutOptions(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            string isFixedLength = m_xmlElement.GetAttribute("isFixedLength");
            // The test is case sensitive, so "True" or "TRUE" leaves the option off and the length
            // attribute unread.
            if (isFixedLength == "true")
            {
                m_isFixedLength = true;
                string length = m_xmlElement.GetAttribute("length");
                m_length = System.Convert.ToDouble(length, System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        /// <summary>
        /// Leaves the defaults of not fixed and a length of 0.0, with no XML element.
        /// </summary>
        public RunoutOptions() {}

        public bool IsFixedLength { get { return m_isFixedLength; } set { m_isFixedLength = value; } }
        public double Length { get { return m_length; } set { m_length = value; } }
        public string[] OptionNames { get { return m_optionNames; } }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement attributeElement = doc.CreateElement("RunoutOptions", "OpenRoads");

            XmlAttribute attr = doc.CreateAttribute("isFixedLength");
            // bool.ToString gives "True" or "False"; lowercasing matches the exact "true" test in
            // the constructor.
            attr.Value = m_isFixedLength.ToString().ToLower();
            attributeElement.Attributes.Append(attr);

            attr = doc.CreateAttribute("length");
            attr.Value = m_length.ToString(System.Globalization.CultureInfo.InvariantCulture);
            attributeElement.Attributes.Append(attr);

            return attributeElement;
        }
    }
}
