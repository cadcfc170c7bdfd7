using System;
using System.Linq;
using System.Xml;
using System.Globalization;
using Bentley.Civil;
using Bentley.Civil.Geometry;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    /// <summary>
    /// User-created variable covering class
    /// </summary>
    public class Variable : IComparable<Variable>, IEquatable<Variable>
        {
        private System.Xml.XmlElement m_xmlVariable;

        private string m_name = "";
        private string m_description = "";
        private string m_equation = "";
        private Table m_table = null;
        
        /// <summary>
        /// Constructor with equation, name, and description.
        /// </summary>
        public Variable(string name, string equation, string description)
            {
            m_name = name;
            m_equation = equation;
            m_description = description;
            }

        /// <summary>
        /// Constructor with name, description, and table.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="description"></param>
        /// <param name="interpTable"></param>
        public Variable(string name, string description, Table interpTable)
            {
            m_name = name;
            m_description = description;
            // A null table leaves the variable without a table, so HasTable returns false.
            if (interpTable != null)
                {
                m_table = interpTable;
                }
            }

        /// <summary>
        /// Constructor with XML element.
        /// </summary>
        /// <param name="xmlElement"></param>
        public Variable(XmlElement xmlElement)
            {
            m_xmlVariable = xmlElement;
            if (m_xmlVariable != null)
                {
                m_name = m_xmlVariable.GetAttribute("name");
                m_description = m_xmlVariable.GetAttribute("description");
                m_equation = m_xmlVariable.GetAttribute("equation");
                double equationval = 0;
                if (m_equation.Contains(".") && Double.TryParse(m_equation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                    {
                    m_equation = equationval.ToString(CultureInfo.InvariantCulture);
                    }

                // If there are several Table children, the last one wins.
                foreach (XmlNode node in m_xmlVariable.ChildNodes)
                    {
                    if (node.Name == "Table")
                        {
                        m_table = new Table(node as XmlElement);
                        }
                    }
                }
            }
        /// <summary>
        /// Gets the name of the variable
        /// </summary>
        public string Name
            {
            get { return m_name; }
            }

        /// <summary>
        /// Gets the description of the variable
        /// </summary>
        public string Description
            {
            get { return m_description; }
            set { m_description = value; }
            }

        /// <summary>
        /// Gets the equation of the variable
        /// </summary>
        public string Equation
            {
            get { return m_equation; }
            // The setter applies the same decimal normalisation as the XML constructor, so "2.500"
            // is stored as "2.5".
            set 
                { 
                m_equation = value;
                double equationval = 0;
                if (m_equation.Contains(".") && Double.TryParse(m_equation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                    {
                    m_equation = equationval.ToString(CultureInfo.InvariantCulture);
                    }
                }
            }

        /// <summary>
        /// Gets the table of the variable
        /// </summary>
        public Table Table
            {
            get { return m_table; }
            }

        /// <summary>
        /// Returns a value evaluated from the internal Equation property
        /// </summary>
        /// <returns></returns>
        private Double Evaluate()
            {
            // This always returns 0, so Value() with no input always gives 0.
            return 0.0;
            }

        /// <summary>
        /// Returns the variable's value as a double.
        /// </summary>
        /// <returns></returns>
        public Double Value()
            {
            return Evaluate();
            }

        /// <summary>
        /// Returns the variable's value as a double.
        /// </summary>
        /// <returns></returns>
        public double Value(double input)
            {
            // Both table lookups require a table to be present; check HasTable first.
            return m_table.Value(input.ToString(CultureInfo.InvariantCulture));
            }

        /// <summary>
        /// Returns the variable's value as a double.
        /// </summary>
        /// <returns></returns>
        public double Value(string input)
            {
            return m_table.Value(input);
            }

        /// <summary>
        /// Returns whether this variable has a table
        /// </summary>
        public bool HasTable()
            {
            if (m_table != null)
                {
                return true;
                }
            return false;
            }

        /// <summary>
        /// Gets the name of the table's input variable.
        /// </summary>
        /// <returns></returns>
        public string TableInputVariable()
            {
            if(HasTable())
                {
                return m_table.InputVariableName;
                }
            else
                {
                return "";
                }
            }

        /// <summary>
        /// Used to compare variable names
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public int CompareTo(Variable other)
            {
            // Ordering and equality use the name only and are case-sensitive; the equation and
            // table are ignored.
            return this.Name.CompareTo(other.Name);
            }

        /// <summary>
        /// Used to compare variable names
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(Variable other)
            {
            return this.Name.Equals(other.Name);
            }

        /// <summary>
        /// Creates new xml element for this rule.
        /// </summary>
        /// <param name="doc"></param>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            xmlEl = doc.CreateElement("Variable", "OpenRoads");
            var atr = doc.CreateAttribute("name"); atr.Value = m_name; xmlEl.Attributes.Append(atr);
            if (!string.IsNullOrEmpty(m_equation))
                {
                atr = doc.CreateAttribute("equation"); atr.Value = FormattingHelper.FormatEquationForXml(m_equation); xmlEl.Attributes.Append(atr);
                }

            if (!string.IsNullOrEmpty(m_description))
                {
                atr = doc.CreateAttribute("description"); atr.Value = m_description; xmlEl.Attributes.Append(atr);
                }

            if (HasTable())
                {
                xmlEl.AppendChild(m_table.CreateXmlElement(doc));
                }

            return xmlEl;
            }
        }
    }
