using System;
using System.Collections.Generic;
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
    /// Variable's table element covering class
    /// </summary>
    public class TableEntry : IComparable<TableEntry>
        {
        private System.Xml.XmlElement m_xmlTableEntry;
        private string m_inputValue = "0.0";
        private double m_outputValue;

        /// <summary>
        /// Constructor with XML element.
        /// </summary>
        /// <param name="xmlElement"></param>
        public TableEntry(XmlElement xmlElement)
            {
            m_xmlTableEntry = xmlElement;
            if (m_xmlTableEntry != null)
                {
                m_inputValue = m_xmlTableEntry.GetAttribute("inputValue");
                m_outputValue = Convert.ToDouble(m_xmlTableEntry.GetAttribute("outputValue"), CultureInfo.InvariantCulture);
                }
            }

        /// <summary>
        /// Constructor for when you already know the data
        /// </summary>
        /// <param name="input"></param>
        /// <param name="output"></param>
        public TableEntry(string input, double output)
            {
            m_inputValue = input;
            m_outputValue = output;
            }

        /// <summary>
        /// Gets the input value of the entry
        /// </summary>
        public string InputValue
            {
            get { return m_inputValue; }
            }

        /// <summary>
        /// Gets the output value of the entry
        /// </summary>
        public double OutputValue
            {
            get { return m_outputValue; }
            }

        /// <summary>
        /// Overrides to make comparisons by InputValue
        /// </summary>
        /// <param name="that"></param>
        /// <returns></returns>
        public int CompareTo(TableEntry that)
            {
            double thisn = 0.0;
            double thatn = 0.0;
            
            // Numeric inputs are compared as numbers, so 10 comes after 9. If either input is not
            // numeric, string ordering is used.
            if(Double.TryParse(InputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out thisn) &&
                Double.TryParse(that.InputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out thatn))
                {
                return thisn.CompareTo(thatn);
                }
            else
                {
                return this.InputValue.CompareTo(that.InputValue);
                }
            }

        /// <summary>
        /// Creates new xml element for this rule.
        /// </summary>
        /// <param name="doc"></param>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            var atr = doc.CreateAttribute("inputValue"); atr.Value = FormattingHelper.FormatDoubleForXml(m_inputValue);
            xmlEl = doc.CreateElement("TableEntry", "OpenRoads");
            xmlEl.Attributes.Append(atr);
            atr = doc.CreateAttribute("outputValue"); atr.Value = m_outputValue.ToString(CultureInfo.InvariantCulture);
            xmlEl.Attributes.Append(atr);
            return xmlEl;
            }
        }

    /// <summary>
    /// Variable's table element covering class
    /// </summary>
    public class Table
        {
        private System.Xml.XmlElement m_xmlTable;

        private string m_inputVariableName = "";
        private string m_interpolationType = ""; // e.g. linear
        private string m_description = "";

        private List<TableEntry> m_tableEntries = new List<TableEntry>();

        /// <summary>
        /// Constructor with XML element.
        /// </summary>
        /// <param name="xmlElement"></param>
        public Table(System.Xml.XmlElement xmlElement)
            {
            m_xmlTable = xmlElement;
            if (m_xmlTable != null)
                {
                m_inputVariableName = m_xmlTable.GetAttribute("inputVariableName");
                m_interpolationType = m_xmlTable.GetAttribute("interpolationType");
                m_description = m_xmlTable.GetAttribute("description");

                foreach (XmlNode node in m_xmlTable.ChildNodes)
                    {
                    if (node.Name == "TableEntry")
                        {
                        TableEntry entry = new TableEntry(node as XmlElement);
                        m_tableEntries.Add(entry);
                        }
                    }
                // Entries are sorted by input so that the interpolation in Value can walk adjacent
                // pairs in increasing order.
                m_tableEntries.Sort();
                }
            }

        /// <summary>
        /// Init constructor with non-xml input
        /// </summary>
        /// <param name="inputVar"></param>
        /// <param name="interpolType"></param>
        /// <param name="description"></param>
        /// <param name="entries"></param>
        public Table(string inputVar, string interpolType, string description, List<TableEntry> entries)
            {
            m_inputVariableName = inputVar;
            m_interpolationType = interpolType;
            m_description = description;
            m_tableEntries = entries;
            // The caller's list is sorted in place and kept by this table.
            m_tableEntries.Sort();
            }


        /// <summary>
        /// Gets the variable name to reference for the input value
        /// for fetching table values.
        /// </summary>
        public string InputVariableName
            {
            get { return m_inputVariableName; }
            }


        /// <summary>
        /// Gets the description of the table
        /// </summary>
        public string Description
            {
            get { return m_description; }
            }


        /// <summary>
        /// Gets the number of entries in the table
        /// </summary>
        public int NumberOfEntries
            {
            get { return m_tableEntries.Count; }
            }

        /// <summary>
        /// Gets the interpolation type
        /// </summary>
        public string InterpolationType
            {
            get { return m_interpolationType; }
            }

        /// <summary>
        /// Gets the table entries
        /// </summary>
        public List<TableEntry> Entries
            {
            get { return this.m_tableEntries; }
            }

        /// <summary>
        /// Returns the output value based on the m_interpolation type and the input 
        /// value
        /// </summary>
        /// <param name="inputValue"></param>
        /// <returns></returns>
        public double Value(string inputValue)
            {
            double inputdouble = 0.0;
            //trim the string of the quotations "123"
            char[] charsToTrim = { '\'', '"' };
            // Quotes are removed only when what is left parses as a number, so 'A' stays quoted
            // and is matched as text.
            string newInputValue = inputValue.Trim(charsToTrim);

            //if the trimmed value is a number, use it as the input value
            if (Double.TryParse(newInputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out inputdouble))
                {
                inputValue = newInputValue;
                }
            bool isnumeric = Double.TryParse(inputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out inputdouble);

            for (int i = 0; i < m_tableEntries.Count; i++)
                {
                // An exact string match returns right away. A non-numeric input that matches no
                // entry falls through and returns 0.
                if (inputValue == (m_tableEntries[i].InputValue))
                    {
                    return (m_tableEntries[i].OutputValue);
                    }
                else
                    {
                        if (isnumeric)
                        {
                            double lastvalue = 0.0;
                            bool lastisnumeric = Double.TryParse(m_tableEntries[i].InputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out lastvalue);
                            if (lastisnumeric && inputdouble == lastvalue)
                            {
                                return (m_tableEntries[i].OutputValue);
                            }
                            // Below the first entry, the first output is returned. Above the last
                            // entry, the last output is returned.
                            if (lastisnumeric && inputdouble <= lastvalue && i == 0)
                            {
                                // Supposed to return the first entry if it goes out of bounds
                                return (m_tableEntries[i].OutputValue);
                            }
                            else if (lastisnumeric && inputdouble >= lastvalue && i == m_tableEntries.Count - 1)
                            {
                                // Supposed to return the last entry if it goes out of bounds
                                return (m_tableEntries[i].OutputValue);
                            }

                            double inputvalue1 = 0.0, inputvalue2 = 0.0;
                            if (inputValue == (m_tableEntries[i].InputValue))
                                {
                                return (m_tableEntries[i].OutputValue);
                                }
                            else if (isnumeric == false || InterpolationType == "exactMatch")
                                {
                                if (i == m_tableEntries.Count - 1)
                                    return -1.0;
                                }
                            else if (Double.TryParse(m_tableEntries[i].InputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out inputvalue1) && 
                                        Double.TryParse(m_tableEntries[i + 1].InputValue, NumberStyles.Number, CultureInfo.InvariantCulture, out inputvalue2)
                                        && inputdouble > inputvalue1 && inputdouble < inputvalue2)
                                {

                                switch (m_interpolationType)
                                    {
                                    case "useLowerBound":
                                        return (m_tableEntries[i].OutputValue);
                                    case "useUpperBound":
                                        return (m_tableEntries[i + 1].OutputValue);
                                    case "linear":
                                    default:
                                        // Linear is also the default for an empty or unknown type.
                                        // For example, entries 10 to 1.0 and 20 to 3.0 give 2.0
                                        // for an input of 15.
                                        return (m_tableEntries[i].OutputValue + (m_tableEntries[i + 1].OutputValue - m_tableEntries[i].OutputValue) * (inputdouble - inputvalue1) / (inputvalue2 - inputvalue1));
                                    }
                                }
                        }
                    }
                }

            // return different value instead of the same input value, so function returns a double
            return inputdouble;
            }

        /// <summary>
        /// Creates new xml element for this rule.
        /// </summary>
        /// <param name="doc"></param>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            xmlEl = doc.CreateElement("Table", "OpenRoads");
            var atr = doc.CreateAttribute("inputVariableName"); atr.Value = m_inputVariableName; xmlEl.Attributes.Append(atr);
            atr = doc.CreateAttribute("interpolationType"); atr.Value = m_interpolationType; xmlEl.Attributes.Append(atr);
            if (!string.IsNullOrEmpty(m_description))
                {
                atr = doc.CreateAttribute("description"); atr.Value = m_description; xmlEl.Attributes.Append(atr);
                }

            foreach (TableEntry item in m_tableEntries)
                {
                xmlEl.AppendChild(item.CreateXmlElement(doc));
                }
            return xmlEl;
            }
        }
    }
