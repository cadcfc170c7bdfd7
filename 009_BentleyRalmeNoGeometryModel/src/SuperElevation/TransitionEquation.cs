using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Entries order by their eRate text with an ordinal-style string comparison, so "10" sorts
    /// before "9"; sorting does not look at Length.
    /// </summary>
    public class TransitionEntry : IComparable<TransitionEntry>
    {
        XmlElement m_xmlEntry;
        string m_eRate = "";
        double m_length = 0;

        public TransitionEntry(XmlElement xmlElement)
        {
            m_xmlEntry = xmlElement;

            if (m_xmlEntry != null)
            {
                // A missing attribute reads as "", so an entry built from an element without eRate
                // keeps an empty rate.
                m_eRate = m_xmlEntry.GetAttribute("eRate");
                // ConvertToDouble yields 0 for a missing or unparsable length, so a bad attribute
                // quietly becomes a zero-length entry.
                m_length = FormattingHelper.ConvertToDouble(m_xmlEntry.GetAttribute("length"));
            }
        }

        public TransitionEntry(string neweRate, double newlength)
        {
            m_eRate = neweRate;
            m_length = newlength;
        }

        public string ERate { get { return m_eRate; } }
        public double Length { get { return m_length; } }

        public int CompareTo(TransitionEntry other)
        {
            // Throws NullReferenceException when ERate is null, which can only come from the
            // string constructor.
            return this.ERate.CompareTo(other.ERate);
        }
        
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement element = doc.CreateElement("TransitionEntry", FormattingHelper.XmlNamespace);
            XmlAttribute attribute = doc.CreateAttribute("eRate");
            attribute.Value = m_eRate;
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("length");
            // Written in the invariant culture, so the reader, which parses with the invariant
            // culture, reads back the same value in any locale.
            attribute.Value = FormattingHelper.FormatDoubleForXml(m_length);
            element.Attributes.Append(attribute);

            return element;
        }
    }

    /// <summary>
    /// This is an equation which comes from either a .sep, .sup, or an xml/.crxml file
    /// </summary>
    public class TransitionEquation
    {
        XmlElement m_xmlTransitionEquation;
        //mEquParser is the EquationParser which parses the equation string declared in the variable scope
        EquationParser m_eqParser;

        //m_varList holds our list of mVariables which will be used when performing calculations from our equatin parser
        List<Variable> m_varList = new List<Variable>();
        VariableTable m_varTable = new VariableTable();
        //m_parent is a pointer to the parent object of the equation, which is the SuperelevationCalculator
        SuperelevationCalculator m_parent;

        //our equation name is defined in the equation= tag, not from the Variable scope.
        string m_name = "";

        string m_equation = "";

        /// <summary>
        /// Constructor of TransitionEquation
        /// xmlelement - Node that will hold the variable and all its attributes that were parsed from the xml or crxml file
        /// SuperElevationCalculator - parent object, used to get to any XML
        /// </summary>
        public TransitionEquation(XmlElement xmlElement, SuperelevationCalculator parent)
        {
            m_parent = parent;

            //If the TransitionEquation Node isn't empty
            if (xmlElement != null)
            {
                //Get the element, and store it in our member variable incase we need it again.
                m_xmlTransitionEquation = xmlElement;

                //get the name of our Transition Equation
                m_name = m_xmlTransitionEquation.GetAttribute("name");

                //Get the equation and, if it is a plain number written with a ".", rewrite it in the invariant format.
                m_equation = m_xmlTransitionEquation.GetAttribute("equation");

                // A plain number such as "0.5" is normalised to its invariant form, while an
                // expression such as "e*0.5" fails the parse and stays as written.
                double dNum = 0;
                // Text without "." is never normalised, so integers and comma-decimal text keep
                // their original spelling.
                if (m_equation.Contains("."))
                {
                    if (FormattingHelper.CheckIfDoubleAndGetValue(m_equation, out dNum))
                    {
                        m_equation = FormattingHelper.FormatDoubleForXml(dNum);
                    }
                }

                //Not it's time to get all the variables that belong in our transition equation
                //The GetElementsByTagName will get us a list of variables - in each one of these variables, would be a representation of its interpolation table.
                foreach (XmlNode node in m_xmlTransitionEquation.GetElementsByTagName("Variable"))
                {
                    // A Variable is made for every descendant element named Variable, not just
                    // direct children, and each one is kept in document order.
                    Variable theVar = new Variable(node as XmlElement);

                    m_varList.Add(theVar);
                }
            }

            //Initialize our parser
            m_eqParser = new EquationParser();

        }

        /// <summary>
        /// The variables are copied into a new list, so later changes to the caller's list don't
        /// show here, but the Variable objects themselves are shared.
        /// </summary>
        public TransitionEquation(string name, string equation, List<Variable> varList)
        {
            m_name = name;
            m_equation = equation;

            double dNum = 0;
            if (m_equation.Contains("."))
            {
                if (FormattingHelper.CheckIfDoubleAndGetValue(m_equation, out dNum))
                {
                    m_equation = FormattingHelper.FormatDoubleForXml(dNum);
                }
            }

            foreach (Variable var in varList)
            {
                m_varList.Add(var);
            }

            //Initialize our parser
            m_eqParser = new EquationParser();
        }

        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        public string Equation
        {
            get { return m_equation; }
        }

        public List<Variable> Variables
        {
            get { return m_varList; }
        }

        /// <summary>
        /// Evaluate will return a String of the evaulated value of the equation tag
        /// This is where the equation is parsed, using the EquationParser
        /// </summary>
        public double Evaluate(double eRate)
        {
            double returnDouble = 0;

            //Clear out the parser of any previously set values
            m_eqParser.ResetVariables();

            try
            {
                //Add in all of our constant values, such as Speed, Radius, Initial Cross Slope
                m_eqParser.AddConstants(this.m_parent.GlobalVariables);

                //Add in the Variable values, such as the transition rate, and any other value that's been declared in the grouxp of variable XML tags
                m_eqParser.AddVariables(m_varList);

                if (m_parent.RuntimeVariables != null)
                {
                    m_eqParser.AddVariables(m_parent.RuntimeVariables);
                }

                //Parse the equation, and store the value.
                string value = m_eqParser.Parse(m_equation, m_parent.LogWriter);

                // An empty parse result is treated as 0 rather than sent to ConvertToDouble, which
                // would also give 0.
                if (value != "")
                {
                    returnDouble = FormattingHelper.ConvertToDouble(value);
                }
                else
                {
                    returnDouble = 0;
                }

                return returnDouble;
            }
            catch (Exception e)
            {
                if (m_parent != null)
                {
                    m_parent.LogWriter.AddErrorElement("Transition Equation Evaluate", e.Message);
                }
                return 0;
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement element = doc.CreateElement("TransitionEquation", FormattingHelper.XmlNamespace);
            XmlAttribute attribute = doc.CreateAttribute("name");
            attribute.Value = m_name;
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("equation");
            // Swaps the current culture's currency decimal separator for ".", so "0,5" written
            // under a comma locale is stored as "0.5".
            attribute.Value = FormattingHelper.FormatEquationForXml(m_equation);
            element.Attributes.Append(attribute);

            foreach (Variable var in m_varList)
            {
                element.AppendChild(var.CreateXmlElement(doc));
            }

            return element;
        }

    }

    public class TransitionOptions
    {
        private XmlElement m_xmlElement;
        bool m_interpolateTables = true;
        /// <summary>
        /// 1.0 is the default when the attribute is missing or empty.
        /// </summary>
        double m_percentTransitionOnTangent = 1.0;
        bool m_useSpiralLength = true;
        bool m_lengthsAreTotalTransition;

        string m_transitionType = "Linear";
        double m_nonLinearLength;

        bool m_startInsideLaneRotationWithOutside;
        double m_halfLaneWidth;

        string[] m_optionNames = new string[] {
                "percentTransitionOnTangent",
                "interpolateTables",
                "useSpiralLength",
                "lengthsAreTotalTransition",
                "transitionType",
                "nonLinearCurveLength",
                "startInsideLaneRotationWithOutside",
                "halfLaneWidth" };

        public TransitionOptions(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;

            string attribute = m_xmlElement.GetAttribute("percentTransitionOnTangent");
            if (attribute != null && attribute.Length > 0)
            {
                m_percentTransitionOnTangent = FormattingHelper.ConvertToDouble(attribute);
            }

            attribute = m_xmlElement.GetAttribute("interpolateTables");
            // GetAttribute gives "" and never null for a missing attribute, so this branch always
            // runs, and anything but the exact text "false" means true.
            if (attribute != null)
            {
                if (attribute == "false")
                    m_interpolateTables = false;
                else
                    m_interpolateTables = true;
            }

            attribute = m_xmlElement.GetAttribute("useSpiralLength");
            if (attribute != null)
            {
                if (attribute == "false")
                    m_useSpiralLength = false;
                else
                    m_useSpiralLength = true;
            }

            attribute = m_xmlElement.GetAttribute("lengthsAreTotalTransition");
            if (attribute != null)
            {
                // Only the exact lowercase text "true" turns this on; "True" or a missing
                // attribute leaves it false.
                if (attribute == "true")
                    m_lengthsAreTotalTransition = true;
                else
                    m_lengthsAreTotalTransition = false;
            }

            // Unlike the other options this is overwritten without a check, so a missing attribute
            // replaces the "Linear" default with "".
            m_transitionType = m_xmlElement.GetAttribute("transitionType");

            attribute = m_xmlElement.GetAttribute("nonLinearCurveLength");
            if (attribute != null && attribute.Length > 0)
            {
                m_nonLinearLength = FormattingHelper.ConvertToDouble(attribute);
            }

            attribute = m_xmlElement.GetAttribute("startInsideLaneRotationWithOutside");
            if (attribute != null && attribute.Length > 0)
            {
                if (attribute == "true")
                    m_startInsideLaneRotationWithOutside = true;
                else
                    m_startInsideLaneRotationWithOutside = false;
            }

            attribute = m_xmlElement.GetAttribute("halfLaneWidth");
            if (attribute != null && attribute.Length > 0)
            {
                m_halfLaneWidth = FormattingHelper.ConvertToDouble(attribute);
            }
        }

        public TransitionOptions(double percentTransitionOnTangent, bool interpolateTables, bool useSpiralLength,
                                bool lengthsAreTotalTransition, string transitionType, double nonLinearCurveLength,
                                bool startInsideLaneRotationWithOutside, double halfLaneWidth
        )
        {
            this.m_percentTransitionOnTangent = percentTransitionOnTangent;
            this.m_interpolateTables = interpolateTables;
            this.m_useSpiralLength = useSpiralLength;
            this.m_lengthsAreTotalTransition = lengthsAreTotalTransition;
            this.m_transitionType = transitionType;
            this.m_nonLinearLength = nonLinearCurveLength;
            this.m_startInsideLaneRotationWithOutside = startInsideLaneRotationWithOutside;
            this.m_halfLaneWidth = halfLaneWidth;
        }

        public double PercentTransitionOnTangent
        {
            get { return m_percentTransitionOnTangent; }
            set { m_percentTransitionOnTangent = value; }
        }
        public bool InterpolateTables
        {
            get { return m_interpolateTables; }
            set { m_interpolateTables = value; }
        }
        public bool UseSpiralLength
        {
            get { return m_useSpiralLength; }
            set { m_useSpiralLength = value; }
        }
        public bool LengthsAreTotalTransition
        {
            get { return m_lengthsAreTotalTransition; }
            set { m_lengthsAreTotalTransition = value; }
        }
        public string TransitionType
        {
            get { return m_transitionType; }
            set { m_transitionType = value; }
        }
        public double NonLinearLength
        {
            get { return m_nonLinearLength; }
            set { m_nonLinearLength = value; }
        }
        public bool StartInsideLaneRotationWithOutside
        {
            get { return m_startInsideLaneRotationWithOutside; }
            set { m_startInsideLaneRotationWithOutside = value; }
        }
        public double HalfLaneWidth
        {
            get { return m_halfLaneWidth; }
            set { m_halfLaneWidth = value; }
        }
        public string[] OptionNames
        {
            get { return m_optionNames; }
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement element = doc.CreateElement("TransitionOptions", FormattingHelper.XmlNamespace);
            XmlAttribute attribute = doc.CreateAttribute("interpolateTables");
            // bool.ToString gives "True"/"False"; lowering it to "true"/"false" matches the
            // exact-case checks in the XML constructor.
            attribute.Value = m_interpolateTables.ToString().ToLower();
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("percentTransitionOnTangent");
            attribute.Value = FormattingHelper.FormatDoubleForXml(m_percentTransitionOnTangent);
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("useSpiralLength");
            attribute.Value = m_useSpiralLength.ToString().ToLower();
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("lengthsAreTotalTransition");
            attribute.Value = m_lengthsAreTotalTransition.ToString().ToLower();
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("transitionType");
            attribute.Value = m_transitionType;
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("nonLinearCurveLength");
            attribute.Value = FormattingHelper.FormatDoubleForXml(m_nonLinearLength);
            element.Attributes.Append(attribute);
            attribute = doc.CreateAttribute("startInsideLaneRotationWithOutside");
            attribute.Value = m_startInsideLaneRotationWithOutside.ToString().ToLower();
            element.Attributes.Append(attribute);

            attribute = doc.CreateAttribute("halfLaneWidth");
            attribute.Value = FormattingHelper.FormatDoubleForXml(m_halfLaneWidth);
            element.Attributes.Append(attribute);

            return element;
        }

        /// <summary>
        /// Matching is exact and case-sensitive; unknown text, including the "" left by a missing
        /// attribute, maps to Linear.
        /// </summary>
        public SuperElevationTransitionType StringToSuperelevationTransitionType(string transition)
        {
            switch (transition)
            {
                case "Linear":
                    return SuperElevationTransitionType.Linear;
                case "Parabolic":
                    return SuperElevationTransitionType.Parabolic;
                case "Reverse Biquadratic":
                    return SuperElevationTransitionType.ReverseBiquadratic;
                case "Reverse Cubic":
                    return SuperElevationTransitionType.ReverseCubic;
                case "Reverse Parabolic":
                    return SuperElevationTransitionType.ReverseParabolic;
                case "Reverse Parabolic Nonsymmetrical 1":
                    return SuperElevationTransitionType.ReverseParabolicNonSymmetrical1;
                case "Reverse Parabolic Nonsymmetrical 2":
                    return SuperElevationTransitionType.ReverseParabolicNonSymmetrical2;
                case "Reverse Parabolic Symmetrical":
                    return SuperElevationTransitionType.ReverseParabolicSymmetrical;
                default:
                    return SuperElevationTransitionType.Linear;
            }
        }
    }
}
