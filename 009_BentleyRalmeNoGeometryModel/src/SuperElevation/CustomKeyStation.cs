/*
 * Holds a group of superelevation key station definitions read from or written to XML, and applies
 * them to a list of transition points. When it has a parent calculator, each evaluation loads the
 * parser with the calculator's global and runtime variables plus the group's own variables, then
 * tests the criteria. EvaluateStandardStations moves stations of matching standard transitions.
 * AddCustomStations appends new transitions, getting a missing station or cross slope by linear
 * interpolation over the list. Both CreateXmlElement methods rebuild the XML with plain numeric
 * equations normalized.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Globalization;
using Bentley.Civil;
using Bentley.Civil.Geometry;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    /// <summary>
    /// SuperElevation Covering Class
    /// </summary>
    public class CustomKeyStations
        {
        /// <summary>
        /// Source element from the XML constructor; its attributes and children are copied into the
        /// fields below once, during construction.
        /// </summary>
        private System.Xml.XmlElement m_xmlElement;
        private string m_description = "";
        private string m_criteria = "";
        /// <summary>
        /// Calculator that supplies global and runtime variables, a log writer and the baseline
        /// element used for station logging; when it is null, both evaluation methods return
        /// without doing anything.
        /// </summary>
        SuperelevationCalculator m_parent = null;
        /// <summary>
        /// Entries of both kinds in document order; standard and custom entries are told apart only
        /// by their Type string.
        /// </summary>
        private List<CustomKeyStation> m_customKeyStations = new List<CustomKeyStation>();
        /// <summary>
        /// Variables local to this group; on each evaluation they go into the parser after the
        /// calculator's runtime variables.
        /// </summary>
        private List<Variable> m_varList = new List<Variable>();

        /// <summary>
        /// Expression parser shared by both evaluation methods, each of which resets it before
        /// loading variables. Only the XML constructor creates it.
        /// </summary>
        EquationParser m_Parser;
        /// <summary>
        /// Constructor with XML.
        /// </summary>
        /// <param name="xmlElement"></param>
        /// <param name="parent"></param>
        public CustomKeyStations(System.Xml.XmlElement xmlElement, SuperelevationCalculator parent)
            {
            // GetAttribute returns an empty string for a missing attribute, so an element without
            // criteria yields an empty criteria, which the evaluation methods treat as always
            // true.
            m_xmlElement = xmlElement;
            m_parent = parent;

            m_description = m_xmlElement.GetAttribute("description");
            m_criteria = m_xmlElement.GetAttribute("criteria");

            // Only direct children are scanned; Variable and CustomKeyStation nodes are kept in
            // document order and any other child name is ignored.
            foreach (XmlNode node in m_xmlElement.ChildNodes)
                {
                if (node.Name == "Variable")
                    {
                    Variable var = new Variable(node as XmlElement);
                    m_varList.Add(var);
                    }
                if (node.Name == "CustomKeyStation")
                    {
                    CustomKeyStation cks = new CustomKeyStation(node as XmlElement);
                    m_customKeyStations.Add(cks);
                    }
                }

            m_Parser = new EquationParser();
            }

        /// <summary>
        /// Constructor without XML element.
        /// </summary>
        /// <param name="criteria"></param>
        /// <param name="description"></param>
        /// <param name="varList"></param>
        /// <param name="customKeyStationList"></param>
        public CustomKeyStations(string criteria, string description, List<Variable> varList, List<CustomKeyStation> customKeyStationList)
            {
            // No parent and no parser are set here, so objects built this way can be written to
            // XML, but both evaluation methods return without effect. The lists are stored as
            // given, so the caller and this object share them.
            m_criteria = criteria;
            m_description = description;
            m_varList = varList;
            m_customKeyStations = customKeyStationList;
            }

        /// <summary>
        /// Gets or sets the user defined description of the CustomKeyStations element
        /// </summary>
        public string Description
            {
            get { return m_description; }
            set { m_description = value; }
            }

        /// <summary>
        /// Gets or sets a criteria expression that determines when the CustomKeyStation element is used
        /// </summary>
        public string Criteria
            {
            get { return m_criteria; }
            set { m_criteria = value; }
            }


        /// <summary>
        /// Gets a list of Custom Key Stations
        /// </summary>
        public List<CustomKeyStation> CustomKeyStationList
            {
            get { return m_customKeyStations; }
            }

        /// <summary>
        /// Gets a list of variables
        /// </summary>
        public List<Variable> Variables
            {
            get { return m_varList; }
            }

        /// <summary>
        /// Checks for standard type stations
        /// </summary>
        /// <returns> Whether there is a "Standard" type CustomKeyStation in the list of custom key stations</returns>
        public bool StandardStationsInCustomList()
            {
            // Any type other than the exact string Custom counts as standard, including an empty
            // or unrecognized type.
            foreach (CustomKeyStation cks in CustomKeyStationList)
                {
                if (cks.Type != "Custom")
                    {
                    return true;
                    }
                }
            return false;
            }

        /// <summary>
        /// Checks for custom type stations
        /// </summary>
        /// <returns> Whether there is a "Custom" type CustomKeyStation in the list of custom key stations</returns>
        public bool CustomStationsInCustomList()
            {
            // The match is case-sensitive, so an entry typed custom in lower case is counted by
            // the method above instead.
            foreach (CustomKeyStation cks in CustomKeyStationList)
                {
                if (cks.Type == "Custom")
                    {
                    return true;
                    }
                }
            return false;
            }


        /// <summary>
        /// Evaluate the "Standard" type custom key stations, meaning those with an equation 
        /// for their station value
        /// </summary>
        /// <param name="standardTransitionList"></param>
        /// <param name="logWriter"></param>
        /// <param name="endOfCurve"></param>
        public void EvaluateStandardStations(List<TransitionDataHolder> standardTransitionList, SuperElevationHelpers.LogFileWriter logWriter, bool endOfCurve)
            {
            // Without a parent there are no variables or baseline, so nothing is evaluated.
            if (m_parent != null)
                {
                // Resetting first keeps variables from an earlier group or call out; globals go in
                // as constants, then the runtime variables, then this group's own variables.
                m_Parser.ResetVariables();
                m_Parser.AddConstants(m_parent.GlobalVariables);
                m_Parser.AddVariables(m_parent.RuntimeVariables);
                m_Parser.AddVariables(m_varList);

                // The raw criteria text is logged even when it is empty.
                logWriter.AddAttributeToCurrent("criteriaEquation", m_criteria);
                string criteriaResult = "true";
                if (m_criteria.Length != 0)
                    {
                    // The criteria is parsed with the calculator's own log writer, while results
                    // go to the writer passed in.
                    criteriaResult = m_Parser.Parse(m_criteria, m_parent.LogWriter);
                    }

                logWriter.AddAttributeToCurrent("criteriaValue", criteriaResult);

                // The parser returns text, so only the exact strings true and True select the
                // group; any other result, such as TRUE or 1, skips every entry.
                if (criteriaResult == "true" || criteriaResult == "True")
                    {
                    foreach (CustomKeyStation cks in m_customKeyStations)
                        {
                        string name = "";
                        if (cks.Type != "Custom")
                            {
                            // Maps the entry type to the log element name. An unrecognized type
                            // leaves the name empty, and because it matches no transition below,
                            // it changes nothing.
                            switch (cks.Type)
                                {
                                case "NormalCrown":
                                    name = "RunoutStation";
                                    break;
                                case "ZeroCrossSlope":
                                    name = "RunoffStation";
                                    break;
                                case "ReverseCrown":
                                    name = "ReverseCrownStation";
                                    break;
                                case "FullSuper":
                                    name = "FullSuperStation";
                                    break;
                                }

                            string exprString = "";
                            exprString = cks.Equation;
                            // An entry with an empty equation is skipped, leaving the computed
                            // standard station in place.
                            if (exprString.Length != 0)
                                {
                                // double.Parse throws if the parser's text is not a number in
                                // invariant format, such as one with a comma decimal.
                                double newStationValue = double.Parse(m_Parser.Parse(exprString, m_parent.LogWriter), CultureInfo.InvariantCulture);

                                // Type strings pair with point types: NormalCrown with
                                // NormalCrown, ZeroCrossSlope with SuperRunoff, and ReverseCrown
                                // and FullSuper with their namesakes. The break means only the
                                // first transition of that type in the list is moved.
                                for (int index = 0; index < standardTransitionList.Count; index++)
                                    {
                                    if (((standardTransitionList[index].SuperType == RDSuperPointType.NormalCrown) && (cks.Type == "NormalCrown"))
                                        || ((standardTransitionList[index].SuperType == RDSuperPointType.SuperRunoff) && (cks.Type == "ZeroCrossSlope"))
                                        || ((standardTransitionList[index].SuperType == RDSuperPointType.ReverseCrown) && (cks.Type == "ReverseCrown"))
                                        || ((standardTransitionList[index].SuperType == RDSuperPointType.FullSuper) && (cks.Type == "FullSuper"))
                                        )
                                        {
                                        // At the end of a curve the station is logged negated, so
                                        // 1250.0 logs as -1250.0, while the transition itself
                                        // stores the positive value.
                                        XmlElement el = logWriter.AddStationElementToCurrent(name, endOfCurve ? -newStationValue : newStationValue, m_parent.Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                                        logWriter.AddAttributeToElement(el, "equation", cks.Equation);
                                        // The list entry is changed in place, so the caller's list
                                        // sees the new station and the customized flag.
                                        standardTransitionList[index].Station = newStationValue;
                                        standardTransitionList[index].IsCustomized = true;
                                        break;
                                        }
                                    }

                                }
                            }
                        }
                    }
                }
            }


        /// <summary>
        /// Evaluate custom type custom key stations, meaning those that have a
        /// cross slope or restriction target condition as the location of the custom key station. These stations are then added to the standardTransitionList 
        /// List. 
        /// </summary>
        /// <param name="standardTransitionList"></param>
        /// <param name="logWriter"></param>
        public void AddCustomStations(List<TransitionDataHolder> standardTransitionList, SuperElevationHelpers.LogFileWriter logWriter)
            {
            // Same guard and parser loading as the standard evaluation; here only the criteria
            // result is logged, not the criteria text.
            if (m_parent != null)
                {
                // As in the standard evaluation, runtime variables are added to the parser
                // here.
                m_Parser.ResetVariables();
                m_Parser.AddConstants(m_parent.GlobalVariables);
                m_Parser.AddVariables(m_parent.RuntimeVariables);
                m_Parser.AddVariables(m_varList);

                // Collects the new transitions for one key station before they are appended to the
                // input list.
                List<TransitionDataHolder> customTransitionList = new List<TransitionDataHolder>();
                string criteriaResult = "true";
                if (m_criteria.Length != 0)
                    {
                    criteriaResult = m_Parser.Parse(m_criteria, m_parent.LogWriter);
                    }

                logWriter.AddAttributeToCurrent("criteriaValue", criteriaResult);
                if (criteriaResult == "true" || criteriaResult == "True")
                    {
                    foreach (CustomKeyStation cks in m_customKeyStations)
                        {
                        // Only entries typed Custom are handled here. There are three cases: a
                        // station equation, with or without a cross slope equation; only a cross
                        // slope equation; or neither, which adds nothing.
                        if (cks.Type == "Custom")
                            {                            
                            string exprString = "";
                            exprString = cks.Equation;
                            string csExprString = "";
                            csExprString = cks.CrossSlopeEquation;

                            XmlElement el = null;
                            if (exprString.Length != 0)
                                {
                                // Unlike the standard stations, this station is logged without the
                                // end-of-curve negation.
                                double newStationValue = double.Parse(m_Parser.Parse(exprString, m_parent.LogWriter), CultureInfo.InvariantCulture);

                                
                                
                                // The log element is created before interpolation, so it exists
                                // even when every pass below is skipped.
                                el = logWriter.AddStationElementToCurrent("CustomStation", newStationValue, m_parent.Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);

                                logWriter.AddAttributeToElement(el, "equation", exprString);

                                // One transition is built for each existing entry of the input
                                // list, each at the new station. A cross slope equation, when
                                // present, is parsed again on every pass.
                                for (int index = 0; index < standardTransitionList.Count; index++)
                                    {
                                    TransitionDataHolder customTransition = new TransitionDataHolder();
                                    customTransition.CurveSetID = standardTransitionList[0].CurveSetID; //curve set
                                    customTransition.Station = newStationValue;
                                    customTransition.SuperType = RDSuperPointType.UndefinedType; //no specific type

                                    // A cross slope equation gives the rate directly, and no
                                    // interpolation is done.
                                    if (cks.CrossSlopeEquation.Length != 0)
                                        {
                                        double newCrossSlopeValue = double.Parse(m_Parser.Parse(csExprString, m_parent.LogWriter), CultureInfo.InvariantCulture);
                                        customTransition.ERate = newCrossSlopeValue;
                                        logWriter.AddAttributeToElement(el, "crossSlopeEquation", cks.CrossSlopeEquation);
                                        }
                                    else
                                        {
                                        int valueCount = standardTransitionList.Count;
                                        double crossSlopeValue = 0.0;

                                        //if the increasing
                                        if (standardTransitionList[index].Station < standardTransitionList[valueCount - 1].Station)
                                            {
                                            //if it falls in the bounds of the table
                                            if (newStationValue <= standardTransitionList[0].Station || newStationValue >= standardTransitionList[valueCount - 1].Station)
                                                continue;
                                            // Finds the first entry at or past the new station and
                                            // interpolates the rate between it and the previous
                                            // entry. Because the previous entry was below the
                                            // station, X2 - X1 is never zero. Example: 100 at
                                            // -0.02 and 200 at 0.06, station 150 gives -0.02 +
                                            // 0.08 * 50 / 100 = 0.02.
                                            for (int valueIndex = 1; valueIndex < valueCount; valueIndex++)
                                                {
                                                if (newStationValue <= standardTransitionList[valueIndex].Station)
                                                    {
                                                    double Y1 = standardTransitionList[valueIndex - 1].ERate;
                                                    double Y2 = standardTransitionList[valueIndex].ERate;
                                                    double X1 = standardTransitionList[valueIndex - 1].Station;
                                                    double X2 = standardTransitionList[valueIndex].Station;
                                                    crossSlopeValue = Y1 + (Y2 - Y1) * (newStationValue - X1) / (X2 - X1);
                                                    break;
                                                    }
                                                }
                                            }
                                        else //if the list is decreasing
                                            {
                                            //if it falls in the bounds of the table
                                            if (newStationValue >= standardTransitionList[0].Station || newStationValue <= standardTransitionList[valueCount - 1].Station)
                                                continue;
                                            // Finds the first entry at or below the new station.
                                            // The same formula applies, because both differences
                                            // change sign together.
                                            for (int valueIndex = 1; valueIndex < valueCount; valueIndex++)
                                                {
                                                if (newStationValue >= standardTransitionList[valueIndex].Station)
                                                    {
                                                    double Y1 = standardTransitionList[valueIndex - 1].ERate;
                                                    double Y2 = standardTransitionList[valueIndex].ERate;
                                                    double X1 = standardTransitionList[valueIndex - 1].Station;
                                                    double X2 = standardTransitionList[valueIndex].Station;
                                                    crossSlopeValue = Y1 + (Y2 - Y1) * (newStationValue - X1) / (X2 - X1);
                                                    break;
                                                    }
                                                }
                                            }
                                        customTransition.ERate = crossSlopeValue;
                                        }

                                    logWriter.AddAttributeToElement(el, "crossSlopeValue", customTransition.ERate);

                                    customTransitionList.Add(customTransition);
                                    }
                                }
                            else if (csExprString.Length != 0)
                                {                            
                                // The log element is created before the station is known; the
                                // station attributes are added after interpolation.
                                el = logWriter.AddElementToCurrentElement("CustomStation");

                                logWriter.AddAttributeToElement(el, "crossSlopeEquation", cks.CrossSlopeEquation);

                                double newCrossSlopeValue = double.Parse(m_Parser.Parse(csExprString, m_parent.LogWriter), CultureInfo.InvariantCulture);

                                logWriter.AddAttributeToElement(el, "crossSlopeValue", newCrossSlopeValue);

                                // This branch reads the first and last entries, so it expects a
                                // non-empty list.
                                int valueCount = standardTransitionList.Count;
                                double stationValue = 0.0;

                                //if the increasing
                                if (standardTransitionList[0].ERate < standardTransitionList[valueCount - 1].ERate)
                                    {
                                    //if it falls in the bounds of the table
                                    if (newCrossSlopeValue <= standardTransitionList[0].ERate || newCrossSlopeValue >= standardTransitionList[valueCount - 1].ERate)
                                        continue;
                                    // Finds the first pair whose rates bracket the target and
                                    // solves for the station; since Y1 < target <= Y2, the divisor
                                    // is never zero. Example: 100 at -0.02 and 200 at 0.06 with
                                    // target 0.02 gives 100 + 100 * 0.04 / 0.08 = 150.
                                    for (int valueIndex = 1; valueIndex < valueCount; valueIndex++)
                                        {
                                        if (newCrossSlopeValue <= standardTransitionList[valueIndex].ERate)
                                            {
                                            double Y1 = standardTransitionList[valueIndex - 1].ERate;
                                            double Y2 = standardTransitionList[valueIndex].ERate;
                                            double X1 = standardTransitionList[valueIndex - 1].Station;
                                            double X2 = standardTransitionList[valueIndex].Station;


                                            stationValue = X1 + (X2 - X1) * (newCrossSlopeValue - Y1) / (Y2 - Y1);
                                            break;
                                            }

                                        }
                                    }
                                else //if the list is decreasing
                                    {
                                    //if it falls in the bounds of the table
                                    if (newCrossSlopeValue >= standardTransitionList[0].ERate || newCrossSlopeValue <= standardTransitionList[valueCount - 1].ERate)
                                        continue;
                                    for (int valueIndex = 1; valueIndex < valueCount; valueIndex++)
                                        {
                                        if (newCrossSlopeValue >= standardTransitionList[valueIndex].ERate)
                                            {
                                            double Y1 = standardTransitionList[valueIndex - 1].ERate;
                                            double Y2 = standardTransitionList[valueIndex].ERate;
                                            double X1 = standardTransitionList[valueIndex - 1].Station;
                                            double X2 = standardTransitionList[valueIndex].Station;


                                            stationValue = X1 + (X2 - X1) * (newCrossSlopeValue - Y1) / (Y2 - Y1);
                                            break;
                                            }
                                        }
                                    }

                                // Attaches the interpolated station, placed on the calculator's
                                // baseline, to the element created above.
                                logWriter.AddStationAttributesToElement(el, stationValue, m_parent.Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);

                                // Only one transition is added in this case, unlike the
                                // station-equation case, which builds one for each list entry.
                                TransitionDataHolder customTransition = new TransitionDataHolder();

                                customTransition.SetCoordinates(stationValue, newCrossSlopeValue);
                                customTransition.SuperType = RDSuperPointType.UndefinedType; //no specific type
                                // The curve set is copied from the first entry, as in the
                                // station-equation case.
                                customTransition.CurveSetID = standardTransitionList[0].CurveSetID; //curve set
                                customTransitionList.Add(customTransition);
                                }
                            }

                        // The collected transitions are appended after each key station. The list
                        // is then cleared, so each item is appended only once.
                        foreach (TransitionDataHolder item in customTransitionList)
                            {
                            standardTransitionList.Add(item);
                            }
                        customTransitionList.Clear();
                        }
                    }
                }
            }

        /// <summary>
        /// Creates new xml element for this rule.
        /// </summary>
        /// <param name="doc"></param>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            // Written in the OpenRoads namespace. An empty description or criteria is left out;
            // because reading a missing attribute yields an empty string, a round trip gives the
            // same values.
            xmlEl = doc.CreateElement("CustomKeyStations", "OpenRoads");
            if (!string.IsNullOrEmpty(m_description))
                {
                var atr = doc.CreateAttribute("description"); atr.Value = m_description; xmlEl.Attributes.Append(atr);
                }
            if (!string.IsNullOrEmpty(m_criteria))
                {
                var atr = doc.CreateAttribute("criteria"); atr.Value = m_criteria; xmlEl.Attributes.Append(atr);
                }

            // All variables are written before all key stations, so any interleaving of the two in
            // the source element is not kept.
            foreach (Variable var in m_varList)
                {
                xmlEl.AppendChild(var.CreateXmlElement(doc));
                }

            foreach (CustomKeyStation cks in m_customKeyStations)
                {
                xmlEl.AppendChild(cks.CreateXmlElement(doc));
                }
            return xmlEl;
            }
        }

    /// <summary>
    /// Custom Key Station element covering class
    /// </summary>
    public class CustomKeyStation
        {
        private System.Xml.XmlElement m_xmlElement;

        private string m_type = "";
        private string m_description = "";
        private string m_equation ="";
        private string m_crossSlopeEquation = "";

        private List<Variable> m_variables = new List<Variable>();
     
        /// <summary>
        /// Constructor with XML element.
        /// </summary>
        /// <param name="xmlElement"></param>
        public CustomKeyStation(XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;

            // A missing attribute reads as an empty string; the evaluation methods act only on
            // Custom or the four standard type names.
            m_type = m_xmlElement.GetAttribute("type");
            m_description = m_xmlElement.GetAttribute("description");
            m_equation = m_xmlElement.GetAttribute("equation");
            double equationval = 0;
            // A plain number with a decimal point is rewritten in invariant form, so 0.50 becomes
            // 0.5 and 1,000.25 becomes 1000.25; expressions and numbers without a point stay as
            // written.
            if (m_equation.Contains(".") && Double.TryParse(m_equation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                {
                m_equation = equationval.ToString(CultureInfo.InvariantCulture);
                }
			// The cross slope equation gets the same numeric normalization as the station
			// equation.
			m_crossSlopeEquation = m_xmlElement.GetAttribute("crossSlopeEquation");
            equationval = 0;
            if (m_crossSlopeEquation.Contains(".") && Double.TryParse(m_crossSlopeEquation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                {
                m_crossSlopeEquation = equationval.ToString(CultureInfo.InvariantCulture);
                }

            // GetElementsByTagName matches Variable elements at any depth, not only direct
            // children.
            foreach (XmlNode var in (m_xmlElement.GetElementsByTagName("Variable")))
                {
                Variable tmpVar = new Variable(var as XmlElement);
                m_variables.Add(tmpVar);
                }
            }

        /// <summary>
        /// Constructor without XML element.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="description"></param>
        /// <param name="equation"></param>
        /// <param name="crossSlope"></param>
        public CustomKeyStation(string type, string description, string equation, string crossSlope)
            {
            // Same normalization as the XML constructor; equation and crossSlope must not be null,
            // since Contains is called on both.
            m_type = type;
            m_description = description;
            m_equation = equation;
            double equationval = 0;
            if (m_equation.Contains(".") && Double.TryParse(m_equation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                {
                m_equation = equationval.ToString(CultureInfo.InvariantCulture);
                }
            m_crossSlopeEquation = crossSlope;
            equationval = 0;
            if (m_crossSlopeEquation.Contains(".") && Double.TryParse(m_crossSlopeEquation, NumberStyles.Number, CultureInfo.InvariantCulture, out equationval))
                {
                m_crossSlopeEquation = equationval.ToString(CultureInfo.InvariantCulture);
                }

            }


        /// <summary>
        /// Gets the type of key station
        /// </summary>
        public string Type
            {
            get { return m_type; }
            }

        /// <summary>
        /// Gets the user defined description of the element
        /// </summary>
        public string Description
            {
            get { return m_description; }
            }

        /// <summary>
        /// Gets the equation associated with this item
        /// </summary>
        public string Equation
            {
            get { return m_equation; }
            }


        /// <summary>
        /// Gets the CrossSlope equation associated with this item
        /// </summary>
        public string CrossSlopeEquation
            {
            get { return m_crossSlopeEquation; }
            }

        /// <summary>
        /// Gets the list of variables.
        /// </summary>
        public List<Variable> Variables
            {
            get { return m_variables; }
            }

        /// <summary>
        /// Creates new xml element for this rule.
        /// </summary>
        /// <param name="doc"></param>
        public XmlElement CreateXmlElement(XmlDocument doc)
            {
            XmlElement xmlEl;
            // The type and equation attributes are always written, even when empty; the
            // description and cross slope are written only when set. Equations pass through
            // FormattingHelper before being stored as attribute text.
            xmlEl = doc.CreateElement("CustomKeyStation", "OpenRoads");
            var atr = doc.CreateAttribute("type"); atr.Value = m_type; xmlEl.Attributes.Append(atr);
            if (!string.IsNullOrEmpty(m_description))
                {
                atr = doc.CreateAttribute("description"); atr.Value = m_description; xmlEl.Attributes.Append(atr);
                }
            atr = doc.CreateAttribute("equation"); atr.Value = FormattingHelper.FormatEquationForXml(m_equation); xmlEl.Attributes.Append(atr);
            if (!string.IsNullOrEmpty(m_crossSlopeEquation))
                {
                atr = doc.CreateAttribute("crossSlopeEquation"); atr.Value = FormattingHelper.FormatEquationForXml(m_crossSlopeEquation); xmlEl.Attributes.Append(atr);
                }
            return xmlEl;
            }

        }
    }
