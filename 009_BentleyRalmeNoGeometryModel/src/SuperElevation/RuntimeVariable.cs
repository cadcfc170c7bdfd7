/*
 * Holds one named, typed variable: its value, display name, description, optional minimum and
 * maximum, optional list of allowed selection values, and an override kind that names an internal
 * option. It is built either by parsing an XML element or from values passed to one of three other
 * constructors. CreateXmlElement writes it back as a RuntimeVariable element in the "OpenRoads"
 * namespace. Type names and override names are mapped both ways by matching switches, and unknown
 * text falls back to the string type and None. For decimal variables, the value text passes
 * through FormattingHelper when it is stored and when it is written.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Runtime.ExceptionServices;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    public class RuntimeVariable
        {
        /// <summary>
        /// Set by every constructor, and it decides which attributes are read and how values are
        /// formatted.
        /// </summary>
        VariableType m_type;
        string m_name = "";
        string m_displayName = "";
        string m_value = "";
        string m_description = "";
        OverrideInternalOptionVariableType m_overrideVariable;
        string m_minValue = "";
        string m_maxValue = "";
        /// <summary>
        /// Stays null unless the XML constructor reads a string or integer variable, or the list
        /// constructor is used; readers of SelectionValues must handle null.
        /// </summary>
        List<string> m_selectionValues;
        /// <summary>
        /// Only the XML constructor sets this; variables built from values keep it null.
        /// </summary>
        XmlElement m_xmlElement;

        /// <summary>
        /// The type switch is case-sensitive: type="decimal" gives DoubleVariable, while "Decimal",
        /// an unknown name or a missing attribute gives StringVariable.
        /// </summary>
        public RuntimeVariable(XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;
            m_name = xmlElement.GetAttribute("name");
            string typeString = xmlElement.GetAttribute("type");
            switch(typeString)
                {
                case "boolean":
                    m_type = VariableType.BooleanVariable;
                    break;
                case "integer":
                    m_type = VariableType.IntegerVariable;
                    break;
                case "decimal":
                    m_type = VariableType.DoubleVariable;
                    break;
                case "string":
                default:
                    m_type = VariableType.StringVariable;
                    break;
                }

            //get the variables value and description
            string temp;
            temp = "NotEmpty";
            // defaultValue wins whenever it is non-empty; an absent attribute reads as an empty
            // string, so the value attribute is used instead. Example: defaultValue absent and
            // value="3" stores "3".
            temp = xmlElement.GetAttribute("defaultValue");
            if (temp.Length > 0)
                m_value = xmlElement.GetAttribute("defaultValue");
            else
                m_value = xmlElement.GetAttribute("value");

            // Text is reformatted only when the helper accepts it as a double; otherwise the raw
            // text is kept.
            if (m_type == VariableType.DoubleVariable)
                {
                double val = 0.0;
                if (FormattingHelper.CheckIfDoubleAndGetValue(m_value, out val))
                    m_value = FormattingHelper.FormatDoubleForXml(m_value);
                }
            // A missing displayName or description reads as an empty string, so the field ends
            // empty.
            temp = xmlElement.GetAttribute("displayName");
            if (temp != null)
                m_displayName = temp;

            temp = xmlElement.GetAttribute("description");
            if (temp != null)
                m_description = temp;

            // Only string and integer variables read selection values; boolean and decimal ones
            // keep a null list. GetElementsByTagName matches descendants at any depth, and entries
            // with an empty value are skipped.
            if(m_type == VariableType.StringVariable || m_type == VariableType.IntegerVariable)
                {
                m_selectionValues = new List<string>();
                foreach(object value in m_xmlElement.GetElementsByTagName("SelectionValue"))
                    {
                    XmlElement valueElement = value as XmlElement;
                    string valueString = valueElement.GetAttribute("value");
                    if (valueString != null && valueString.Length > 0)
                        m_selectionValues.Add(valueString);
                    }
                }

            // Limits are read only for decimal and integer variables; the others keep empty
            // minimum and maximum.
            if(m_type == VariableType.DoubleVariable || m_type == VariableType.IntegerVariable)
                {
                temp = xmlElement.GetAttribute("minimumValue");
                if (temp != null)
                    m_minValue = temp;

                temp = xmlElement.GetAttribute("maximumValue");
                if (temp != null)
                    m_maxValue = temp;
                }

            // A missing or unrecognised override name becomes None.
            string overRideTypeString = xmlElement.GetAttribute("overRideInternalOptionVariable");
            m_overrideVariable = StringToOverrideType(overRideTypeString);
            }

        /// <summary>
        /// This form has no limits and no selection list, so the list stays null and the limits
        /// stay empty.
        /// </summary>
        public RuntimeVariable(string name, string displayName, VariableType type, string value, string description, OverrideInternalOptionVariableType overRideVariable)
            {
            m_name = name;
            m_displayName = displayName;
            m_type = type;
            m_value = value;
            if (m_type == VariableType.DoubleVariable)
                {
                double val = 0.0;
                if (FormattingHelper.CheckIfDoubleAndGetValue(m_value, out val))
                    m_value = FormattingHelper.FormatDoubleForXml(m_value);
                }
            m_description = description;
            m_overrideVariable = overRideVariable;
            }

        /// <summary>
        /// The list is copied, so later changes to the caller's list do not reach this variable; a
        /// null list throws NullReferenceException. The value is stored exactly as given, with no
        /// decimal formatting.
        /// </summary>
        public RuntimeVariable(string name, string displayName, VariableType type, string value, List<string> selectionvalues, string description, OverrideInternalOptionVariableType overRideVariable)
            {
            m_name = name;
            m_displayName = displayName;
            m_type = type;
            m_value = value;
            m_selectionValues = new List<string>();
            foreach (string s in selectionvalues)
                m_selectionValues.Add(s);
            m_description = description;
            m_overrideVariable = overRideVariable;
            }

        /// <summary>
        /// The limits are stored as given; for decimals they are formatted only when written out by
        /// CreateXmlElement.
        /// </summary>
        public RuntimeVariable(string name, string displayName, VariableType type, string value, string minval, string maxval, string description, OverrideInternalOptionVariableType overRideVariable)
            {
            m_name = name;
            m_displayName = displayName;
            m_type = type;
            m_value = value;
            if (m_type == VariableType.DoubleVariable)
                {
                double val = 0.0;
                if (FormattingHelper.CheckIfDoubleAndGetValue(m_value, out val))
                    m_value = FormattingHelper.FormatDoubleForXml(m_value);
                }
            m_description = description;
            m_minValue = minval;
            m_maxValue = maxval;
            m_overrideVariable = overRideVariable;
            }

        public string Name
            {
            get { return m_name; }
            }

        /// <summary>
        /// Display name and value are the only fields that can change after construction.
        /// </summary>
        public string DisplayName
            {
            get
                {
                return m_displayName;
                }
            set
                {
                m_displayName = value;
                }
            }

        public VariableType Type
            {
            get { return m_type; }
            }

        public string Value
            {
            get { return m_value; }
            // Applies the same decimal normalisation as the constructors, so a value assigned here
            // matches one read from XML.
            set
                {
                m_value = value;
                if (m_type == VariableType.DoubleVariable)
                    {
                    double val = 0.0;
                    if (FormattingHelper.CheckIfDoubleAndGetValue(m_value, out val))
                        m_value = FormattingHelper.FormatDoubleForXml(m_value);
                    }
                }
            }

        public string Description
            {
            get { return m_description; }
            }

        public OverrideInternalOptionVariableType OverrideVariable
            {
            get { return m_overrideVariable; }
            }

        public string MinimumValue
            {
            get { return m_minValue; }
            }

        public string MaximumValue
            {
            get { return m_maxValue; }
            }

        /// <summary>
        /// Returns the live list, not a copy, so a caller's edits appear in the next
        /// CreateXmlElement output.
        /// </summary>
        public List<string> SelectionValues
            {
            get { return m_selectionValues; }
            }

        /// <summary>
        /// Writes the attributes name, type, value and overRideInternalOptionVariable every time;
        /// None is written as "none". displayName, description, minimumValue and maximumValue are
        /// written only when non-empty. Each selection value becomes a child element in the same
        /// namespace.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement newElement = doc.CreateElement("RuntimeVariable", "OpenRoads");

            XmlAttribute name = doc.CreateAttribute("name");
            name.Value = m_name;
            newElement.Attributes.Append(name);

            if (!String.IsNullOrEmpty(m_displayName))
                {
                XmlAttribute displayName = doc.CreateAttribute("displayName");
                displayName.Value = m_displayName;
                newElement.Attributes.Append(displayName);
                }

            XmlAttribute type = doc.CreateAttribute("type");
            switch(m_type)
                {
                case VariableType.BooleanVariable:
                    type.Value = "boolean";
                    break;
                case VariableType.DoubleVariable:
                    type.Value = "decimal";
                    break;
                case VariableType.IntegerVariable:
                    type.Value = "integer";
                    break;
                case VariableType.StringVariable:
                default:
                    type.Value = "string";
                    break;
                }
            newElement.Attributes.Append(type);

            XmlAttribute value = doc.CreateAttribute("value");
            // On output a decimal value always goes through FormatDoubleForXml, whereas on input
            // it is reformatted only when the helper accepts it.
            if (m_type == VariableType.DoubleVariable)
                value.Value = FormattingHelper.FormatDoubleForXml(m_value);
            else
                value.Value = m_value;
            newElement.Attributes.Append(value);

            XmlAttribute overrideAttribute = doc.CreateAttribute("overRideInternalOptionVariable");
            overrideAttribute.Value = OverrideTypeToString(m_overrideVariable);
            newElement.Attributes.Append(overrideAttribute);

            if (!String.IsNullOrEmpty(m_description))
                {
                XmlAttribute desc = doc.CreateAttribute("description");
                desc.Value = m_description;
                newElement.Attributes.Append(desc);
                }

            if (!String.IsNullOrEmpty(m_minValue))
                {
                XmlAttribute min = doc.CreateAttribute("minimumValue");
                if (m_type == VariableType.DoubleVariable)
                    min.Value = FormattingHelper.FormatDoubleForXml(m_minValue);
                else
                    min.Value = m_minValue;

                newElement.Attributes.Append(min);
                }

            if (!String.IsNullOrEmpty(m_maxValue))
                {
                XmlAttribute max = doc.CreateAttribute("maximumValue");
                if (m_type == VariableType.DoubleVariable)
                    max.Value = FormattingHelper.FormatDoubleForXml(m_maxValue);
                else
                    max.Value = m_maxValue;

                newElement.Attributes.Append(max);
                }

            // A null or empty list adds no children; for decimal variables each entry is formatted
            // like the value.
            if (m_selectionValues != null && m_selectionValues.Count > 0)
                {
                foreach(var val in m_selectionValues)
                    {
                    XmlElement selectValueElement = doc.CreateElement("SelectionValue", "OpenRoads");
                    XmlAttribute valueAttribute = doc.CreateAttribute("value");

                    if (m_type == VariableType.DoubleVariable)
                        valueAttribute.Value = FormattingHelper.FormatDoubleForXml(val);
                    else
                        valueAttribute.Value = val;

                    selectValueElement.Attributes.Append(valueAttribute);
                    newElement.AppendChild(selectValueElement);
                    }
                }
            return newElement;
            }

        /// <summary>
        /// Inverse of StringToOverrideType, so every named member survives a write and read round
        /// trip; for example, RotatedLanes is written as "nRotatedLanes" and read back as
        /// RotatedLanes.
        /// </summary>
        String OverrideTypeToString(OverrideInternalOptionVariableType type)
            {
            switch(type)
                {
                case OverrideInternalOptionVariableType.InterpolateTables:
                    return "interpolateTables";
                case OverrideInternalOptionVariableType.PercentTransitionOnTangent:
                    return "percentTransitionOnTangent";
                case OverrideInternalOptionVariableType.UseSpiralLength:
                    return "useSpiralLength";
                case OverrideInternalOptionVariableType.LengthsAreTotalTransition:
                    return "lengthsAreTotalTransition";
                case OverrideInternalOptionVariableType.TransitionType:
                    return "transitionType";
                case OverrideInternalOptionVariableType.NonLinearCurveLength:
                    return "nonLinearCurveLength";
                case OverrideInternalOptionVariableType.StartInsideLaneRotationWithOutside:
                    return "startInsideLaneRotationWithOutside";
                case OverrideInternalOptionVariableType.RunoutIsFixedLength:
                    return "runoutIsFixedLength";
                case OverrideInternalOptionVariableType.RunoutLength:
                    return "runoutLength";
                case OverrideInternalOptionVariableType.RotatedLanes:
                    return "nRotatedLanes";
                case OverrideInternalOptionVariableType.None:
                default:
                    return "none";
                }
            }

        /// <summary>
        /// Matching is exact and case-sensitive, so "InterpolateTables" with a capital letter maps
        /// to None.
        /// </summary>
        OverrideInternalOptionVariableType StringToOverrideType(string type)
            {
            switch(type)
                {
                case "interpolateTables":
                    return OverrideInternalOptionVariableType.InterpolateTables;
                case "percentTransitionOnTangent":
                    return OverrideInternalOptionVariableType.PercentTransitionOnTangent;
                case "useSpiralLength":
                    return OverrideInternalOptionVariableType.UseSpiralLength;
                case "lengthsAreTotalTransition":
                    return OverrideInternalOptionVariableType.LengthsAreTotalTransition;
                case "transitionType":
                    return OverrideInternalOptionVariableType.TransitionType;
                case "nonLinearCurveLength":
                    return OverrideInternalOptionVariableType.NonLinearCurveLength;
                case "startInsideLaneRotationWithOutside":
                    return OverrideInternalOptionVariableType.StartInsideLaneRotationWithOutside;
                case "runoutIsFixedLength":
                    return OverrideInternalOptionVariableType.RunoutIsFixedLength;
                case "runoutLength":
                    return OverrideInternalOptionVariableType.RunoutLength;
                case "nRotatedLanes":
                    return OverrideInternalOptionVariableType.RotatedLanes;
                case "none":
                default:
                    return OverrideInternalOptionVariableType.None;
                }
            }
        }
    }
