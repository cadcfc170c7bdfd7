/*
 * Loads a superelevation standards XML file into section objects. In Compute, it turns lane sets
 * and curve sets into cross-slope transitions on named superelevation entities. For each curve
 * set, Compute stores global variables, builds a SuperCurveInfo, decides the pivot edge and sign
 * flip, and places normal crown, zero slope, reverse crown and full super points at both curve
 * ends. Per lane set it then runs standard-station customizing, overlap adjustment, custom key
 * stations and transition creation, in that order. m_logWriter is created only by Compute, so the
 * methods that log need Compute to have created it first.
 */
using System;
using System.Xml;
using System.IO;
using System.Collections.Generic;
using System.Text;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class SuperelevationCalculator
    {
        /// <summary>
        /// Holds the parsed standards document. CreateXmlFile replaces it with a freshly built one,
        /// and the file-name constructor leaves it null when the file is missing.
        /// </summary>
        private XmlDocument m_xmlDocument;
        /// <summary>
        /// This is the rule being computed. It is null when the object is built from a file name,
        /// yet Compute, ERate and ComputeTransitionLength all read Rule.
        /// </summary>
        private SuperElevationSectionNamedEntityRule m_rule;
        private Units m_units;
        private CreationByCorridorSettings m_creationByCorridorSettings;
        /// <summary>
        /// Maps names to values that equations read as constants. Values are written with the
        /// invariant culture. AddUpdateGlobalVariable overwrites entries, so each curve end
        /// replaces what the previous one stored.
        /// </summary>
        private Dictionary<string, string> m_globalVariables;
        /// <summary>
        /// Null when the file has neither a RuntimeVariables nor a UserVariables section, unless
        /// AddUpdateRuntimeVariable or SetRuntimeVariables supplies one later.
        /// </summary>
        private RuntimeVariables m_runtimeVariables;
        private MaximumERateCalculations m_maximumERateCalculations;
        private TransitionCalculations m_transitionCalculations;
        private TransitionOptions m_transitionOptions;
        private RunoutOptions m_runoutOptions;
        private CustomKeyStations m_customKeyStations;
        private TransitionOverlapOptions m_transitionOverlapOptions;
        /// <summary>
        /// Becomes true only when LoadXml reaches its end, so a failed Load in the file-name
        /// constructor leaves it false.
        /// </summary>
        private bool m_loadedXML = false;
        /// <summary>
        /// Empty unless the file-name constructor loaded successfully or CreateXmlFile(string) ran;
        /// CreateXmlFile() with an empty name returns false.
        /// </summary>
        private string m_xmlFileName = "";
        /// <summary>
        /// Null until the first Compute call. ERate, ComputeTransitionLength and
        /// AddUpdateGlobalVariable use it without checking for null.
        /// </summary>
        private SuperElevationHelpers.LogFileWriter m_logWriter;

        /// <summary>
        /// These constraint options are built once and passed to every constraint call in
        /// CreateSuperelevationTransitions. DistanceOffset is used with one reference transition
        /// and a measured offset. VectorSlope is used with two references and 0.0. The slope option
        /// CrossSlope is used with one reference transition.
        /// </summary>
        private OptionEntry<SuperElevationDistanceConstraintType> typeDistanceOffset = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.DistanceOffset);
        private OptionEntry<SuperElevationDistanceConstraintType> typeDistanceVectorSlope = new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.VectorSlope);
        private OptionEntry<SuperElevationSlopeConstraintType> typeSlopeCrossSlope = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.CrossSlope);
        private OptionEntry<SuperElevationSlopeConstraintType> typeSlopeMirrorCrossSlope = new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.MirrorCrossSlope);

        /// <summary>
        /// False when the file-name constructor found no file or when loading threw.
        /// </summary>
        public bool LoadedXML
        {
            get { return m_loadedXML; }
        }

        /// <summary>
        /// Null when the file-name constructor skipped or failed loading.
        /// </summary>
        public XmlDocument XMLRuleFile
        {
            get
            {
                return m_xmlDocument;
            }
        }

        /// <summary>
        /// Unlike the file-name constructor, this one lets a load failure reach the caller. LoadXml
        /// must run before ReplaceOptionsOptionsWithRuntimeVariables, because the latter reads
        /// RuntimeVariables, TransitionOptions and RunoutOptions, which only LoadXml fills.
        /// </summary>
        public SuperelevationCalculator(SuperElevationSectionNamedEntityRule rule)
        {
            m_rule = rule;
            m_xmlDocument = new XmlDocument();
            m_xmlDocument.Load(rule.RuleFile);
            m_globalVariables = new Dictionary<string, string>();
            LoadXml();
            ReplaceOptionsOptionsWithRuntimeVariables();
        }

        /// <summary>
        /// Does nothing when the name is empty or the file is missing. In that case every section,
        /// m_globalVariables included, stays null and LoadedXML stays false.
        /// </summary>
        public SuperelevationCalculator(string fileName)
        {
            if (!String.IsNullOrEmpty(fileName) && File.Exists(fileName))
            {
                m_xmlDocument = new XmlDocument();
                try
                {
                    // Any exception from Load, LoadXml or the override pass is caught and
                    // discarded below; LoadedXML is the only sign of failure.
                    m_xmlDocument.Load(fileName);
                    // The name is remembered only after Load succeeds, so CreateXmlFile() never
                    // targets a file that failed to parse.
                    m_xmlFileName = fileName;
                    m_globalVariables = new Dictionary<string, string>();
                    LoadXml();
                    ReplaceOptionsOptionsWithRuntimeVariables();
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Only top-level nodes are examined, and only the children of a node whose qualified name
        /// is exactly OpenRoadsSuperelevation are read, so a prefixed root such as
        /// x:OpenRoadsSuperelevation is ignored. Each recognised child replaces any earlier section
        /// of the same kind, so when sections are duplicated the last one wins.
        /// </summary>
        private void LoadXml()
        {
            if (m_xmlDocument != null)
            {
                foreach (XmlNode node in m_xmlDocument.ChildNodes)
                {
                    if (node.Name == "OpenRoadsSuperelevation")
                    {
                        foreach (XmlNode subNode in node.ChildNodes)
                        {
                            // Units, the settings element (under either name) and the variables
                            // element (under either name) are tested with separate ifs. The
                            // remaining sections share one else-if chain; this works because each
                            // node name matches at most one test.
                            if (subNode.Name == "Units")
                            {
                                m_units = new Units(subNode as XmlElement);
                            }
                            if (subNode.Name == "CreationByCorridorSettings" || subNode.Name== "DefaultSettings")
                            {
                                m_creationByCorridorSettings = new CreationByCorridorSettings(subNode as XmlElement);
                            }
                            if (subNode.Name == "RuntimeVariables" || subNode.Name == "UserVariables")
                            {
                                // Section constructors receive this calculator while LoadXml is
                                // still running. At that moment any section that appears later in
                                // the file is still null.
                                m_runtimeVariables = new RuntimeVariables(subNode as XmlElement, this);
                            }
                            if (subNode.Name == "MaximumERateCalculations")
                            {
                                m_maximumERateCalculations = new MaximumERateCalculations(subNode as XmlElement, this);
                            }
                            else if (subNode.Name == "TransitionCalculations")
                            {
                                m_transitionCalculations = new TransitionCalculations(subNode as XmlElement, this);
                            }
                            else if (subNode.Name == "TransitionOptions")
                            {
                                m_transitionOptions = new TransitionOptions(subNode as XmlElement);
                            }
                            else if (subNode.Name == "RunoutOptions")
                            {
                                m_runoutOptions = new RunoutOptions(subNode as XmlElement);
                            }
                            else if (subNode.Name == "CustomKeyStations")
                            {
                                m_customKeyStations = new CustomKeyStations(subNode as XmlElement, this);
                            }
                            else if (subNode.Name == "TransitionOverlapOptions")
                            {
                                m_transitionOverlapOptions = new TransitionOverlapOptions(subNode as XmlElement);
                            }
                        }
                    }
                }
            }
            // Set even when the document had no recognised root or sections. LoadedXML therefore
            // means the parse finished, not that any section exists.
            m_loadedXML = true;
        }

        /// <summary>
        /// Compares exactly and case-sensitively against the eight accepted names. For example,
        /// "linear", or "Linear " with a trailing space, returns false, and the TransitionType
        /// override is then ignored.
        /// </summary>
        private bool IsValidTransitionType(string transitionType)
        {
            switch (transitionType)
            {
                case "Linear": return true;
                case "Parabolic": return true;
                case "Reverse Biquadratic": return true;
                case "Reverse Cubic": return true;
                case "Reverse Parabolic": return true;
                case "Reverse Parabolic Nonsymmetrical 1": return true;
                case "Reverse Parabolic Nonsymmetrical 2": return true;
                case "Reverse Parabolic Symmetrical": return true;
            }
            return false;
        }

        /// <summary>
        /// Compares exactly. -999.0 is the value treated as normal crown (see the NC/RC notes in
        /// Compute), and 0.0 means no superelevation. A value such as -998.9999 produced by
        /// arithmetic would not match.
        /// </summary>
        public bool IsNormalCrownOrZeroCrossSlope(double maxERate)
        {
            return maxERate == -999.0 || maxERate == 0.0;
        }

        /// <summary>
        /// Applies option overrides carried by runtime variables. A variable counts only when its
        /// override kind and declared type match a branch below and its text passes that branch's
        /// check; otherwise the option keeps its file value. Variables are visited in dictionary
        /// order, so if two target the same option the later one wins. Only the constructors call
        /// this, so variables added later do not change any option.
        /// </summary>
        private void ReplaceOptionsOptionsWithRuntimeVariables()
        {
            if (RuntimeVariables != null)
            {
                foreach (KeyValuePair<string, RuntimeVariable> pair in RuntimeVariables.RuntimeVariableList)
                {
                    RuntimeVariable runtimeVariable = pair.Value;
                    VariableType variableType = runtimeVariable.Type;
                    OverrideInternalOptionVariableType overrideVariableType = runtimeVariable.OverrideVariable;
                    if (overrideVariableType == OverrideInternalOptionVariableType.PercentTransitionOnTangent && variableType == VariableType.DoubleVariable)
                    {
                        double percentTransitionOnTangent = -1.0;
                        // The -1.0 start value is always overwritten by TryParse; only invariant
                        // text from 0 to 1 inclusive is taken. "0.67" is accepted and "67" is out
                        // of range. "0,67" parses as 67, because the comma is a thousands
                        // separator in the invariant culture, so it is rejected too.
                        if (Double.TryParse(runtimeVariable.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out percentTransitionOnTangent) && percentTransitionOnTangent >= 0.0 && percentTransitionOnTangent <= 1.0)
                        {
                            TransitionOptions.PercentTransitionOnTangent = percentTransitionOnTangent;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.InterpolateTables && variableType == VariableType.BooleanVariable)
                    {
                        // Only the four spellings true, True, false and False are recognised.
                        // Anything else, such as TRUE or 1, leaves InterpolateTables unchanged.
                        // Every boolean override below follows the same rule.
                        if (runtimeVariable.Value == "true" || runtimeVariable.Value == "True")
                        {
                            TransitionOptions.InterpolateTables = true;
                        }
                        else if (runtimeVariable.Value == "false" || runtimeVariable.Value == "False")
                        {
                            TransitionOptions.InterpolateTables = false;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.UseSpiralLength && variableType == VariableType.BooleanVariable)
                    {
                        if (runtimeVariable.Value == "true" || runtimeVariable.Value == "True")
                        {
                            TransitionOptions.UseSpiralLength = true;
                        }
                        else if (runtimeVariable.Value == "false" || runtimeVariable.Value == "False")
                        {
                            TransitionOptions.UseSpiralLength = false;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.LengthsAreTotalTransition && variableType == VariableType.BooleanVariable)
                    {
                        if (runtimeVariable.Value == "true" || runtimeVariable.Value == "True")
                        {
                            TransitionOptions.LengthsAreTotalTransition = true;
                        }
                        else if (runtimeVariable.Value == "false" || runtimeVariable.Value == "False")
                        {
                            TransitionOptions.LengthsAreTotalTransition = false;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.TransitionType && runtimeVariable.Type == VariableType.StringVariable && IsValidTransitionType(runtimeVariable.Value))
                    {
                        // Reached only for a string variable whose text IsValidTransitionType
                        // accepts, so TransitionType always holds one of the eight known names
                        // after an override.
                        TransitionOptions.TransitionType = runtimeVariable.Value;
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.NonLinearCurveLength && variableType == VariableType.DoubleVariable)
                    {
                        double nonLinearLength = TransitionOptions.NonLinearLength;
                        // The start value is discarded, because TryParse writes 0 into the
                        // variable when it fails; the condition then fails and the option is left
                        // alone. The value must be strictly positive, so "0" is rejected.
                        if (Double.TryParse(runtimeVariable.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out nonLinearLength) && nonLinearLength > 0.0)
                        {
                            TransitionOptions.NonLinearLength = nonLinearLength;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.StartInsideLaneRotationWithOutside && variableType == VariableType.BooleanVariable)
                    {
                        if (runtimeVariable.Value == "true" || runtimeVariable.Value == "True")
                        {
                            TransitionOptions.StartInsideLaneRotationWithOutside = true;
                        }
                        else if (runtimeVariable.Value == "false" || runtimeVariable.Value == "False")
                        {
                            TransitionOptions.StartInsideLaneRotationWithOutside = false;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.RunoutLength && variableType == VariableType.DoubleVariable)
                    {
                        double length = RunoutOptions.Length;
                        // Zero is accepted here, unlike the non-linear length; negative text is
                        // rejected.
                        if (Double.TryParse(runtimeVariable.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out length) && length >= 0)
                        {
                            RunoutOptions.Length = length;
                        }
                    }
                    else if (overrideVariableType == OverrideInternalOptionVariableType.RunoutIsFixedLength && variableType == VariableType.BooleanVariable)
                    {
                        if (runtimeVariable.Value == "true" || runtimeVariable.Value == "True")
                        {
                            RunoutOptions.IsFixedLength = true;
                        }
                        else if (runtimeVariable.Value == "false" || runtimeVariable.Value == "False")
                        {
                            RunoutOptions.IsFixedLength = false;
                        }
                    }
                }
            }
        }

        public Dictionary<string, string> GlobalVariables
        {
            get { return m_globalVariables; }
            // Replacing the dictionary also changes what AddUpdateGlobalVariable updates and what
            // later parsers receive through AddConstants.
            set { m_globalVariables = value; }
        }

        public RuntimeVariables RuntimeVariables
        {
            get { return m_runtimeVariables; }
            set { m_runtimeVariables = value; }
        }

        /// <summary>
        /// Stores key=value in the global dictionary and mirrors it as a Variable element under the
        /// writer's CurrentElement. For a key already present, the writer is asked for an existing
        /// Variable named key under the current element. That element is reused, so repeated
        /// updates within one log section do not pile up. A new element is made only when none is
        /// found, and never for MaxE. m_logWriter and m_globalVariables must both be non-null.
        /// </summary>
        public void AddUpdateGlobalVariable(string key, string value)
        {
            XmlElement element = null;
            if (m_globalVariables.ContainsKey(key))
            {
                m_globalVariables[key] = value;
                // The lookup is only under the current element, so the same key updated under a
                // different parent gets a fresh element there.
                element = m_logWriter.FindExistingUnderCurrent("Variable", "name", key);
                if (element == null && key != "MaxE")
                {
                    element = m_logWriter.AddElementToCurrentElement("Variable");
                }
            }
            else
            {
                m_globalVariables.Add(key, value);
                if (key != "MaxE")
                {
                    element = m_logWriter.AddElementToCurrentElement("Variable");
                }
            }
            if (element != null) m_logWriter.AddAttributeToElement(element, "name", key);
            // PivotType is logged with a label while the dictionary keeps the bare code: "1" is
            // stored as "1" and logged as "1 (Inside Edge)". Codes outside 0 to 6 get no label.
            if (key == "PivotType")
            {
                string pivotTypeText = "";
                switch (value)
                {
                    case "0": pivotTypeText = " (Crown)"; break;
                    case "1": pivotTypeText = " (Inside Edge)"; break;
                    case "2": pivotTypeText = " (Outside Edge)"; break;
                    case "3": pivotTypeText = " (Left Edge)"; break;
                    case "4": pivotTypeText = " (Right Edge)"; break;
                    case "5": pivotTypeText = " (Divided Inside)"; break;
                    case "6": pivotTypeText = " (Centerline)"; break;
                    default: pivotTypeText = ""; break;
                }
                m_logWriter.AddAttributeToElement(element, "value", value + pivotTypeText);
            }
            else
            {
                m_logWriter.AddAttributeToElement(element, "value", value);
            }
        }

        /// <summary>
        /// Creates the collection on first use. No option overrides are re-applied, so an override
        /// variable added this way does not change TransitionOptions or RunoutOptions.
        /// </summary>
        public void AddUpdateRuntimeVariable(RuntimeVariable variable)
        {
            if (m_runtimeVariables == null)
            {
                m_runtimeVariables = new RuntimeVariables(variable);
            }
            else
            {
                m_runtimeVariables.AddOrUpdate(variable);
            }
        }

        public SuperElevationSectionNamedEntityRule Rule
        {
            get { return m_rule; }
        }

        /// <summary>
        /// Rate tables are searched first. The first table whose name matches supplies its speeds
        /// in stored order, and the search stops there. Only if that yields nothing, including a
        /// matching table with no speed rows, are rate equations of the same name used. Returns an
        /// empty list when nothing matches or the file had no MaximumERateCalculations section.
        /// </summary>
        public List<string> GetDesignSpeeds(string eRateTable)
        {
            List<string> designSpeeds = new List<string>();
            if (m_maximumERateCalculations != null)
            {
                foreach (RateTable rateTable in m_maximumERateCalculations.RateTables)
                {
                    if (rateTable.Name == eRateTable)
                    {
                        foreach (DesignSpeedRateTable designSpeedRateTable in rateTable.DesignSpeedRateTables)
                        {
                            designSpeeds.Add(designSpeedRateTable.Speed);
                        }
                        break;
                    }
                }
                if (designSpeeds.Count == 0)
                {
                    foreach (RateEquation rateEquation in m_maximumERateCalculations.RateEquations)
                    {
                        if (rateEquation.Name == eRateTable)
                        {
                            foreach (string speed in rateEquation.Speeds)
                            {
                                designSpeeds.Add(speed);
                            }
                            break;
                        }
                    }
                }
            }
            return designSpeeds;
        }

        /// <summary>
        /// Table names come before equation names; a name used by both a table and an equation
        /// appears twice.
        /// </summary>
        public List<string> GetEListOptions()
        {
            List<string> eListOptions = new List<string>();
            if (m_maximumERateCalculations != null)
            {
                foreach (RateTable rateTable in m_maximumERateCalculations.RateTables)
                {
                    eListOptions.Add(rateTable.Name);
                }
                foreach (RateEquation rateEquation in m_maximumERateCalculations.RateEquations)
                {
                    eListOptions.Add(rateEquation.Name);
                }
            }

            return eListOptions;
        }

        /// <summary>
        /// All transition tables are offered as one localized SpeedTable entry.
        /// ComputeTransitionLength recognises that choice by comparing Rule.LSelection with the
        /// same localized string, so both must come from the same language.
        /// </summary>
        public List<string> GetLListOptions()
        {
            List<string> lListOptions = new List<string>();
            if (m_transitionCalculations != null)
            {
                if (m_transitionCalculations.TransitionTables.Count > 0)
                {
                    lListOptions.Add(StringLocalizer.Instance.GetLocalizedString("SpeedTable"));
                }
                foreach (TransitionEquation transitionEquation in m_transitionCalculations.TransitionEquations)
                {
                    lListOptions.Add(transitionEquation.Name);
                }
            }
            return lListOptions;
        }

        /// <summary>
        /// Finds the maximum superelevation rate for Rule.ESelection. A rate table of that name is
        /// tried first, then a rate equation of that name; if neither yields a value the result is
        /// 0. The value is rounded with Units.RoundCrossSlope. A MaxECalculations log element is
        /// made current while this runs, and the previous current element is restored before
        /// returning.
        /// </summary>
        public double ERate(double radius, string strSpeed, Dictionary<string, string> globalVariables)
        {
            double result = 0;
            bool usedTable = false;
            XmlElement ECalculationElement = m_logWriter.AddElementToCurrentElement("MaxECalculations");
            // The element that was current on entry is saved here and restored at the end, so
            // callers see their own current element after the call.
            XmlElement saveCurrentElement = m_logWriter.CurrentElement;
            m_logWriter.CurrentElement = ECalculationElement;
            foreach (RateTable rateTable in m_maximumERateCalculations.RateTables)
            {
                // Only the first table named Rule.ESelection is examined. The break after its
                // speed loop ends the table search even when no speed row matched; the equation
                // search then runs.
                if (rateTable.Name == Rule.ESelection)
                {
                    foreach (DesignSpeedRateTable designSpeedRateTable in rateTable.DesignSpeedRateTables)
                    {
                        double doubleDS1 = 0;
                        double doubleDS2 = 0;
                        // A row is taken when its speed text equals strSpeed or its number is
                        // greater than strSpeed's number, and the first such row wins. Rows
                        // therefore need to be in ascending speed order for this to pick the next
                        // higher speed. With rows 40, 50 and 60: "50" matches the 50 row by text,
                        // "55" passes over 40 and 50 and uses 60, and "70" matches none.
                        if (designSpeedRateTable.Speed == strSpeed || (Double.TryParse(strSpeed, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out doubleDS1) && Double.TryParse(designSpeedRateTable.Speed, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out doubleDS2) && doubleDS2 > doubleDS1))
                        {
                            // The InterpolateTables option is passed to ComputeRate and also
                            // chooses the resultFrom label below.
                            result = Units.RoundCrossSlope(designSpeedRateTable.ComputeRate(radius, TransitionOptions.InterpolateTables));
                            string resultFromText = "From Interpolated Table ";
                            if (!TransitionOptions.InterpolateTables)
                            {
                                resultFromText = "From Non-interpolated Table ";
                            }
                            // The sentinels -999 and 999 are logged as NC and RC instead of as
                            // numbers.
                            if (result == -999.0)
                            {
                                m_logWriter.AddAttributeToCurrent("value", "NC");
                            }
                            else if (result == 999.0)
                            {
                                m_logWriter.AddAttributeToCurrent("value", "RC");
                            }
                            else
                            {
                                m_logWriter.AddAttributeToCurrent("value", result.ToString(System.Globalization.CultureInfo.InvariantCulture));
                            }
                            m_logWriter.AddAttributeToCurrent("resultFrom", resultFromText + rateTable.Name);
                            usedTable = true;
                            break;
                        }
                    }
                    break;
                }
            }
            // Also reached when a table of that name exists but no speed row qualified.
            if (!usedTable)
            {
                foreach (RateEquation rateEquation in m_maximumERateCalculations.RateEquations)
                {
                    if (rateEquation.Name == Rule.ESelection)
                    {
                        // A Variables child is added under the calculation element and made
                        // current, so the variables logged while the equation is evaluated land
                        // there.
                        m_logWriter.CurrentElement = ECalculationElement;
                        XmlElement variableElement = m_logWriter.AddElementToCurrentElement("Variables");
                        m_logWriter.CurrentElement = variableElement;
                        result = Units.RoundCrossSlope(EvaluateEquation(rateEquation));
                        // Unlike the table branch, this logs the number as it is, even a sentinel
                        // value.
                        m_logWriter.AddAttributeToElement(ECalculationElement, "value", result.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        m_logWriter.AddAttributeToElement(ECalculationElement, "resultFrom", "From Equation: " + rateEquation.Name);
                        m_logWriter.AddAttributeToElement(ECalculationElement, "equation", rateEquation.Equation);
                        break;
                    }
                }
            }
            // Both branches arrive here; the element that was current on entry is put back.
            m_logWriter.CurrentElement = saveCurrentElement;
            return result;
        }

        /// <summary>
        /// Returns 0 at once for a normal crown or zero rate. Otherwise, when the localized
        /// SpeedTable choice is selected, a transition table gives the length; any other choice is
        /// matched to a transition equation by name. A table result is returned as soon as it is
        /// found and is neither rounded nor checked for zero. Only the equation path and the
        /// no-match fall-through reach the zero check and Units.RoundStation.
        /// </summary>
        public double ComputeTransitionLength(double eRate, string strSpeed, double nRotLanes)
        {
            double result = 0;
            if (IsNormalCrownOrZeroCrossSlope(eRate))
            {
                return 0;
            }
            // Logged under whatever element is current; the element is created even when no length
            // is found.
            XmlElement LCalculationElement = m_logWriter.AddElementToCurrentElement("TransitionLengthCalculations");
            if (Rule.LSelection == StringLocalizer.Instance.GetLocalizedString("SpeedTable"))
            {
                string lengthResultsMessage = " From Interpolated Speed Table";
                if (!TransitionOptions.InterpolateTables)
                {
                    lengthResultsMessage = " From Non-interpolated Speed Table";
                }
                foreach (TransitionTable transitionTable in m_transitionCalculations.TransitionTables)
                {
                    double doubleDS1 = 0;
                    double doubleDS2 = 0;
                    // Same next-higher rule as ERate, with the operands swapped: doubleDS1 holds
                    // the table speed. If a qualifying table gives no length, the loop carries on
                    // to later tables, which also qualify when they are faster. With tables 40, 50
                    // and 60 and speed "45", the 50 table is tried first, then 60.
                    if (transitionTable.Speed == strSpeed || (Double.TryParse(transitionTable.Speed, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out doubleDS1) && Double.TryParse(strSpeed, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out doubleDS2) && doubleDS1 > doubleDS2))
                    {
                        RotatedLanesTable aboveZeroTransitionTable = null;
                        foreach (RotatedLanesTable rotatedLanesTable in transitionTable.RotatedLanesTables)
                        {
                            // Exact double comparison, so 1.5 rotated lanes only matches a table
                            // declared for 1.5.
                            if (rotatedLanesTable.NRotatedLanes == nRotLanes)
                            {
                                result = rotatedLanesTable.GetLength(eRate, TransitionOptions.InterpolateTables);
                                m_logWriter.AddAttributeToElement(LCalculationElement, "value", result);
                                m_logWriter.AddAttributeToElement(LCalculationElement, "resultFrom", "Table " + nRotLanes + " rotated lanes:" + lengthResultsMessage);
                                return result;
                            }
                            else if (rotatedLanesTable.NRotatedLanes == 1)
                            {
                                // Remembers a one-lane table as a fallback; if several exist, the
                                // last one seen is kept.
                                aboveZeroTransitionTable = rotatedLanesTable;
                            }
                        }

                        // The fallback needs both a one-lane table and a non-empty
                        // TransitionAdjustmentEquation. Its result multiplies the one-lane length:
                        // a factor of 1.5 with a one-lane length of 60 gives 90.
                        if (aboveZeroTransitionTable != null && m_transitionCalculations.TransitionAdjustmentEquation.Length > 0)
                        {
                            // A fresh parser whose constants are the current global variables, so
                            // the equation sees the values Compute stored for this curve set.
                            EquationParser parser = new EquationParser();
                            parser.ResetVariables();
                            try
                            {
                                parser.AddConstants(GlobalVariables);
                                XmlElement variableElement = m_logWriter.AddElementToElement(LCalculationElement, "Variables");
                                XmlElement saveCurrentElement = m_logWriter.CurrentElement;
                                m_logWriter.CurrentElement = variableElement;
                                // Passing the writer makes the parser log its variables under the
                                // Variables element made current just above; the previous current
                                // element is restored right after.
                                string sAdjust = parser.Parse(m_transitionCalculations.TransitionAdjustmentEquation, m_logWriter);
                                m_logWriter.CurrentElement = saveCurrentElement;
                                double adjust = 1.0;
                                // An empty result keeps the factor at 1.0. Text that is not an
                                // invariant number makes Double.Parse throw; the catch below turns
                                // that into a logged error and a length of 0.
                                if (sAdjust != "")
                                    adjust = Double.Parse(sAdjust, System.Globalization.CultureInfo.InvariantCulture);
                                result = aboveZeroTransitionTable.GetLength(eRate, TransitionOptions.InterpolateTables);
                                m_logWriter.AddAttributeToElement(LCalculationElement, "value", result);
                                // The logged value is the unscaled one-lane length, and the factor
                                // appears only in resultFrom; the scaled value is what is
                                // returned.
                                m_logWriter.AddAttributeToElement(LCalculationElement, "resultFrom", "Table " + nRotLanes + " rotated lanes:" + adjust.ToString(System.Globalization.CultureInfo.InvariantCulture) + " * " + result.ToString(System.Globalization.CultureInfo.InvariantCulture) + lengthResultsMessage);
                                result *= adjust;
                                return result;


                            }
                            catch (Exception e)
                            {
                                m_logWriter.AddErrorElement("Transition length from table", e.Message);
                                return 0;
                            }


                        }
                    }
                }
            }
            else
            {
                // Matches Rule.LSelection against equation names, and the first match is evaluated
                // with the rate. No match leaves result at 0, which the zero check below reports.
                foreach (TransitionEquation equation in m_transitionCalculations.TransitionEquations)
                {
                    if (Rule.LSelection == equation.Name)
                    {
                        XmlElement variableElement = m_logWriter.AddElementToElement(LCalculationElement, "Variables");
                        XmlElement saveCurrentElement = m_logWriter.CurrentElement;
                        m_logWriter.CurrentElement = variableElement;
                        // Variables logged during evaluation go under the Variables element made
                        // current just before this call.
                        result = equation.Evaluate(eRate);
                        m_logWriter.CurrentElement = saveCurrentElement;
                        m_logWriter.AddAttributeToElement(LCalculationElement, "value", result);
                        m_logWriter.AddAttributeToElement(LCalculationElement, "resultFrom", equation.Name);
                        m_logWriter.AddAttributeToElement(LCalculationElement, "equation", equation.Equation);
                        break;
                    }
                }
            }
            // Compares with 0 using the tolerance of DirectionNearEqual and logs an error, but the
            // value is still rounded and returned.
            if (ComparisonHelpers.DirectionNearEqual(result, 0))
            {
                m_logWriter.AddErrorElement("Transition length calculation", "TransitionLength (for " + nRotLanes + " rotated lanes) cannot be calculated");

            }
            return Units.RoundStation(result);
        }

        private double EvaluateEquation(RateEquation equation)
        {
            return equation.ComputeRate();
        }

        /// <summary>
        /// Runs the whole computation for the rule's section and always returns an empty string.
        /// Results go into the rule's superelevation entities, and the log fragment is stored on
        /// the section. Each lane set is handled on its own: its curve sets produce
        /// OutsideLaneCurveSet results, then customizing, overlap adjustment, custom key stations
        /// and transition creation run over those results in that order. Units, Rule and
        /// TransitionOptions must be non-null.
        /// </summary>
        public string Compute(ComputeSuperInput superInput)
        {
            // A new writer for each call, so the log holds only this run; every later step logs
            // relative to its CurrentElement.
            m_logWriter = new SuperElevationHelpers.LogFileWriter();

            m_logWriter.CurrentElement = m_logWriter.RootElement;
            m_logWriter.AddAttributeToCurrent("sectionName", m_rule.TargetSuperElevationSection.Name);

            string calculationUnits = "";
            // Length units other than these three leave calculationUnits empty.
            if (Units.LengthUnit == UnitType.Foot)
            {
                calculationUnits = "foot";
            }
            else if (Units.LengthUnit == UnitType.US_SurveyFoot)
            {
                calculationUnits = "US survey foot";
            }
            else if (Units.LengthUnit == UnitType.Meters)
            {
                calculationUnits = "meter";
            }
            m_logWriter.AddAttributeToCurrent("calculationUnits", calculationUnits);

            m_logWriter.AddAttributeToCurrent("standardsFile", m_rule.RuleFile);
            int laneSetId = 0;
            // With only one lane set, pivot code 5 (Divided Inside) becomes 6 (Centerline). The
            // change is made on the rule itself, so it persists into later calls.
            if (Rule.PivotMethod == "5" && superInput.LaneSets.Count == 1)
                Rule.PivotMethod = "6";
            // Section limits are converted from metric before logging, matching the units of every
            // station computed below; transitions are converted back to metric only when they are
            // added.
            m_logWriter.AddStationElementToCurrent("StartStation", Units.ConvertFromMetric(Rule.TargetSuperElevationSection.StartDistance), Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
            m_logWriter.AddStationElementToCurrent("StopStation", Units.ConvertFromMetric(Rule.TargetSuperElevationSection.EndDistance), Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
            // One LaneSets element under the root collects a LaneSet child for each lane set.
            XmlElement laneSetsLoggerElement = m_logWriter.AddElementToCurrentElement("LaneSets");
            foreach (SuperRangeLaneSet superRangeLaneSet in superInput.LaneSets)
            {
                // laneSetId is 1-based and appears only in the log.
                laneSetId++;
                m_logWriter.CurrentElement = laneSetsLoggerElement;
                XmlElement laneSetLoggerElement = m_logWriter.AddElementToCurrentElement("LaneSet");
                m_logWriter.CurrentElement = laneSetLoggerElement;
                m_logWriter.AddAttributeToCurrent("id", laneSetId);
                // The F format writes two decimals with the invariant culture; for example 3.6 is
                // logged as "3.60".
                m_logWriter.AddAttributeToCurrent("leftOffset", Units.ConvertFromMetric(superRangeLaneSet.LeftRangeOffset).ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                m_logWriter.AddAttributeToCurrent("rightOffset", Units.ConvertFromMetric(superRangeLaneSet.RightRangeOffset).ToString("F", System.Globalization.CultureInfo.InvariantCulture));

                // The rotated-lane count depends on the pivot method, so it is read after the code
                // 5 to 6 change above.
                double nRotatedLanes = superRangeLaneSet.NumberOfRotatedLanes(Rule.PivotMethod);

                // A file without a runtime variables section has no override.
                if (m_runtimeVariables != null && m_runtimeVariables.VariableOverrideExists(OverrideInternalOptionVariableType.RotatedLanes))
                {
                    // The override's text is parsed with the invariant culture: "2" replaces the
                    // computed count, while text that does not parse leaves the computed count in
                    // place.
                    RuntimeVariable overrideRotatedLanes = m_runtimeVariables.GetOverrideVariable(OverrideInternalOptionVariableType.RotatedLanes);
                    double d = 0;
                    if (overrideRotatedLanes != null && Double.TryParse(overrideRotatedLanes.Value, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out d))
                    {
                        nRotatedLanes = d;
                    }
                }
                // count advances for every curve set, skipped ones included, so the logged id
                // matches the curve set's position in superInput.CurveSets.
                // CreateSuperelevationTransitions, by contrast, numbers only the curve sets that
                // produced results.
                int count = 0;
                List<OutsideLaneCurveSet> outsideLaneResults = new List<OutsideLaneCurveSet>();
                // The lane list as it stands on entry. It is put back before each curve set and
                // again before transitions are copied, so each curve set starts from the same list
                // whatever was assigned to LaneSet in between.
                List<SuperElevationHelpers.LaneInfo> originalLaneSet = superRangeLaneSet.LaneSet;

                XmlElement curveSetsLoggerElement = m_logWriter.AddElementToCurrentElement("CurveSets");
                foreach (SuperElevationHelpers.CurveInfo curveSet in superInput.CurveSets)
                {
                    count++;
                    // Curve sets without arcs are skipped before any log element is created for
                    // them.
                    if (curveSet.Arcs.Count == 0)
                    {
                        continue;
                    }
                    // The current element is moved back to CurveSets explicitly, because the
                    // previous iteration left it deep inside that curve set's log.
                    m_logWriter.CurrentElement = curveSetsLoggerElement;
                    XmlElement curveSetLoggerElement = m_logWriter.AddElementToCurrentElement("CurveSet");
                    m_logWriter.CurrentElement = curveSetLoggerElement;
                    // Errors raised while this curve set is computed are collected under its
                    // element.
                    m_logWriter.ErrorHolderElement = curveSetLoggerElement;
                    m_logWriter.AddAttributeToCurrent("id", count);
                    superRangeLaneSet.LaneSet = originalLaneSet;

                    // Pivots are set for this curve's direction before NormalCrossSlope and the
                    // lane width below are read.
                    superRangeLaneSet.SetLanePivots(curveSet.LeftOrRight, Rule.PivotMethod);

                    // This curve set's globals are logged under its own GlobalVariables element.
                    XmlElement globalVariablesElement = m_logWriter.AddElementToCurrentElement("GlobalVariables");
                    m_logWriter.CurrentElement = globalVariablesElement;
                    // These globals are stored before SuperCurveInfo is built from this
                    // calculator. The f1 format keeps one decimal, so 2 becomes "2.0".
                    AddUpdateGlobalVariable("NRotatedLanes", nRotatedLanes.ToString("f1", System.Globalization.CultureInfo.InvariantCulture));
                    AddUpdateGlobalVariable("PivotType", Rule.PivotMethod);
                    // WidthLane is the width of the first lane in the list, converted from metric.
                    AddUpdateGlobalVariable("WidthLane", Convert.ToString(Units.ConvertFromMetric(superRangeLaneSet.LaneSet[0].Width), System.Globalization.CultureInfo.InvariantCulture));

                    // The sign of the first arc's radius picks the side: a positive radius passes
                    // 1, and a zero or negative radius passes -1.
                    double normCross = superRangeLaneSet.NormalCrossSlope(curveSet.Arcs[0].m_radius > 0 ? 1 : -1);

                    AddUpdateGlobalVariable("InitialCrossSlope", Convert.ToString(normCross, System.Globalization.CultureInfo.InvariantCulture));

                    // Pivot code 6 passes a pivot offset of 0; other codes pass the lane set's
                    // pivot offset.
                    SuperCurveInfo superCurveInfo = new SuperCurveInfo(curveSet, this, (Rule.PivotMethod == "6" ? 0 : superRangeLaneSet.PivotOffset), nRotatedLanes, normCross, curveSetLoggerElement, globalVariablesElement);

                    // A curve set whose SuperCurveInfo has no arcs is dropped, after its log
                    // element and globals were already written.
                    if (superCurveInfo.m_generalInfo.m_nArcs <= 0)
                    {
                        continue;
                    }
                    // Results are added in curve order. AdjustTransitionsForOverlaps and
                    // CreateSuperelevationTransitions treat neighbours in this list as consecutive
                    // curves.
                    OutsideLaneCurveSet OutsideLaneResult = new OutsideLaneCurveSet(superCurveInfo);
                    outsideLaneResults.Add(OutsideLaneResult);


                    for (int i = 0; i < superCurveInfo.m_generalInfo.m_nArcs; i++)
                    {
                        // A rate of 999 is replaced in SuperCurveInfo's own list by the opposite
                        // of the normal cross slope: with normCross -0.02 it becomes 0.02.
                        // CustomizeStandardStations and AdjustTransitionsForOverlaps later read
                        // this updated list.
                        if (superCurveInfo.m_generalInfo.m_dMaxSuperRates[i] == 999.0)
                        {
                            superCurveInfo.m_generalInfo.m_dMaxSuperRates[i] = -normCross;
                        }
                    }
                    // flip becomes -1 when the computed rates must change sign for the chosen
                    // pivot edge; normCross may also be negated on its own below. The default edge
                    // follows the curve: curves with negative direction pivot on the left edge,
                    // others on the right.
                    double flip = 1.0;
                    PivotEdgeType pivotEdgeType = superCurveInfo.m_generalInfo.m_leftOrRight < 0 ? PivotEdgeType.LeftEdge : PivotEdgeType.RightEdge;
                    string pivotMethod = Rule.PivotMethod;
                    // Codes 5 and 6 are resolved from where the lane set lies. A right offset at
                    // or below zero gives 4 (Right Edge), a left offset at or above zero gives 3
                    // (Left Edge), and a set straddling zero keeps 6. This is a local copy, so
                    // Rule.PivotMethod is not changed.
                    if (pivotMethod == "5" || pivotMethod == "6")
                    {
                        if (superRangeLaneSet.RightRangeOffset < 0 || ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.RightRangeOffset, 0.0)) pivotMethod = "4";
                        else if (superRangeLaneSet.LeftRangeOffset > 0 || ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.LeftRangeOffset, 0.0)) pivotMethod = "3";
                        else pivotMethod = "6";  //planar
                    }
                    // A code 3 pivot that sits on the set's left offset, or a code 4 pivot that
                    // sits on its right offset, is treated as code 0 (Crown) for the rest of this
                    // curve set.
                    if (pivotMethod == "3" && ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.LeftRangeOffset))
                        pivotMethod = "0";
                    else if (pivotMethod == "4" && ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.RightRangeOffset))
                        pivotMethod = "0";
                    // Applies when the pivot falls on the right edge and coincides with one of the
                    // set's outer offsets. Code 1 negates normCross. Code 4 flips for curves with
                    // negative direction and otherwise negates normCross unless the pivot is on
                    // the right offset. Any other code flips, and negates normCross unless the
                    // pivot is on the left offset.
                    if (superRangeLaneSet.PivotIsRightEdge(superCurveInfo.m_generalInfo.m_leftOrRight, pivotMethod))
                    {
                        pivotEdgeType = PivotEdgeType.RightEdge;
                        if (ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.LeftRangeOffset) || ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.RightRangeOffset))
                        {
                            if (pivotMethod == "1")
                            {
                                normCross = -normCross;
                            }
                            else if (pivotMethod == "4")
                            {
                                if (superCurveInfo.m_generalInfo.m_leftOrRight < 0) flip = -1.0;
                                else if (!ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.RightRangeOffset)) normCross = -normCross;
                            }
                            else
                            {
                                flip = -1.0;
                                if (!ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.LeftRangeOffset)) normCross = -normCross;
                            }
                        }
                    }
                    else if (superRangeLaneSet.PivotIsLeftEdge(superCurveInfo.m_generalInfo.m_leftOrRight, pivotMethod))
                    {
                        // Mirror of the right-edge case. Code 1 negates normCross. Code 3 flips
                        // for curves with positive direction and otherwise negates normCross. Any
                        // other code flips, and negates normCross unless the pivot is on the right
                        // offset.
                        pivotEdgeType = PivotEdgeType.LeftEdge;
                        if (ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.LeftRangeOffset) || ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.RightRangeOffset))
                        {
                            if (pivotMethod == "1")
                            {
                                normCross = -normCross;
                            }
                            else if (pivotMethod == "3")
                            {
                                if (superCurveInfo.m_generalInfo.m_leftOrRight > 0) flip = -1.0;
                                else normCross = -normCross;
                            }
                            else
                            {
                                flip = -1.0;
                                if (!ComparisonHelpers.DistancesNearEqual(superRangeLaneSet.PivotOffset, superRangeLaneSet.RightRangeOffset)) normCross = -normCross;
                            }
                        }
                    }
                    OutsideLaneResult.pivotEdge = new OptionEntry<PivotEdgeType>(pivotEdgeType);
                    SuperElevationHelpers.LaneInfo outsideLane;
                    // The outside lane is the first lane for curves with positive direction and
                    // the last lane otherwise; its name selects the entity that receives the
                    // transitions.
                    if (superCurveInfo.m_generalInfo.m_leftOrRight > 0)
                        outsideLane = superRangeLaneSet.LaneSet[0];
                    else
                        outsideLane = superRangeLaneSet.LaneSet[superRangeLaneSet.LaneSet.Count - 1];

                    // The outside lane's name is logged on the curve set element, so the current
                    // element is moved back there first.
                    m_logWriter.CurrentElement = curveSetLoggerElement;
                    m_logWriter.AddAttributeToCurrent("outsideLane", outsideLane.Name);

                    // An outside lane whose pivot is on its own outer side (left edge of a left
                    // lane, right edge of a right lane) also flips. The exceptions are code 1,
                    // code 3 on curves with negative direction, and code 4 on curves with positive
                    // direction. && binds tighter than ||, so the condition reads as two
                    // side-and-edge pairs.
                    if (outsideLane.Pivot == PivotEdgeType.LeftEdge && outsideLane.Side == Side.Left || outsideLane.Pivot == PivotEdgeType.RightEdge && outsideLane.Side == Side.Right)
                    {
                        if (pivotMethod != "1")
                        {
                            if (pivotMethod != "3" || superCurveInfo.m_generalInfo.m_leftOrRight > 0)
                            {
                                if (pivotMethod != "4" || superCurveInfo.m_generalInfo.m_leftOrRight < 0)
                                {
                                    flip = -1.0;
                                }
                            }
                        }
                    }
                    // dNormalCrown is the signed normal slope the outside lane starts from.
                    // normCross itself is multiplied by flip further down, after which the two are
                    // equal.
                    OutsideLaneResult.dNormalCrown = normCross * flip;
                    OutsideLaneResult.dFlip = flip;
                    // Builds a flipped copy of the rates, while SuperCurveInfo's list keeps the
                    // unflipped values. For example, 0.06 with flip -1 becomes -0.06.
                    List<double> maxSuperRates = new List<double>();
                    for (int i = 0; i < superCurveInfo.m_generalInfo.m_dMaxSuperRates.Count; i++)
                    {
                        maxSuperRates.Add(superCurveInfo.m_generalInfo.m_dMaxSuperRates[i]);

                        if (maxSuperRates[i] == -999.0) //if 4way/rural road desired and NCRadius specified, NC=-999 and RC=999
                        {
                            // A normal-crown rate takes the outside lane's own normal cross slope,
                            // flipped like the rest.
                            maxSuperRates[i] = outsideLane.NormalCrossSlope * flip;
                        }
                        else if (maxSuperRates[i] == 999.0)
                        {
                            //if 4way/rural road desired and NCRadius specified, NC=-999 and RC=999
                            maxSuperRates[i] = -outsideLane.NormalCrossSlope * flip;
                        }
                        else
                        {
                            maxSuperRates[i] *= flip;
                        }
                    }

                    SuperElevationNamedEntity superelevationNamedEntity = null;

                    // The entity stays null when the rule's name set has no entry for the outside
                    // lane's name.
                    if (Rule.SuperElevationNameSet.ExistName(outsideLane.Name))
                    {
                        superelevationNamedEntity = Rule.SuperElevationNameSet.Get(outsideLane.Name) as SuperElevationNamedEntity;
                    }
                    OutsideLaneResult.superelevation = superelevationNamedEntity;




                    // From here on normCross is the flipped value and equals dNormalCrown; every
                    // station below uses it.
                    normCross *= flip;
                    m_logWriter.CurrentElement = curveSetLoggerElement;
                    // Entry-end stations are logged under a StartOfCurveCalculations element made
                    // current here.
                    XmlElement startOfCurveElement = m_logWriter.AddElementToCurrentElement("StartOfCurveCalculations");
                    m_logWriter.CurrentElement = startOfCurveElement;
                    double runOffLength;
                    // With a spiral and UseSpiralLength, when lengths are total transition, the
                    // runoff is the part of the spiral from zero slope to full rate: spiral × e /
                    // (e − nc). Spiral 100, e 0.06 and nc -0.02 give 100 × 0.06 / 0.08 = 75, and
                    // the runoff then starts 75 before the arc. Otherwise the whole spiral is the
                    // runoff, and SuperCurveInfo's runoff start is kept.
                    if (superCurveInfo.m_bUseSpiralLength && superCurveInfo.m_dBeginSpiralLen > 0.0)
                    {
                        AddUpdateGlobalVariable("SpiralExists", "true");
                        AddUpdateGlobalVariable("SpiralLength", Convert.ToString(superCurveInfo.m_dBeginSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                        if (superCurveInfo.m_bTransitionLengthIsTotal)
                        {
                            // An exact zero test on the slope difference keeps the division safe;
                            // equal slopes give no runoff.
                            if (0.0 != maxSuperRates[0] - normCross)
                            {
                                runOffLength = superCurveInfo.m_dBeginSpiralLen * maxSuperRates[0] / (maxSuperRates[0] - normCross);
                            }
                            else
                            {
                                runOffLength = 0;
                            }
                            superCurveInfo.m_dBeginRunoffStn = superCurveInfo.m_generalInfo.m_dStartCirStns[0] - runOffLength;
                        }
                        else
                        {
                            runOffLength = superCurveInfo.m_dBeginSpiralLen;
                        }
                    }
                    else
                    {
                        // No spiral in use: the runoff length comes from SuperCurveInfo, and the
                        // spiral globals are reset to false and 0.0.
                        AddUpdateGlobalVariable("SpiralExists", "false");
                        AddUpdateGlobalVariable("SpiralLength", "0.0");
                        runOffLength = superCurveInfo.m_dBeginRunoff;
                    }

                    // Kept for the runoff-length split in AdjustTransitionsForOverlaps and for the
                    // custom key station log.
                    OutsideLaneResult.dInRunOffLength = runOffLength;
                    m_logWriter.AddStationElementToCurrent("StartOfSpiralStation", superCurveInfo.m_generalInfo.m_dStartStn, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    m_logWriter.AddStationElementToCurrent("StartOfArcStation", superCurveInfo.m_generalInfo.m_dStartCirStns[0], Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);

                    // These globals hold the entry values only until the end-of-curve block below
                    // overwrites them with the exit values.
                    AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(superCurveInfo.m_generalInfo.m_dStartStn, System.Globalization.CultureInfo.InvariantCulture));
                    AddUpdateGlobalVariable("StartOfArc", Convert.ToString(superCurveInfo.m_generalInfo.m_dStartCirStns[0], System.Globalization.CultureInfo.InvariantCulture));


                    // Full super = runoff start + runoff + adjustment, rounded to station
                    // precision. A start of 1000, runoff of 75 and adjustment of 0 give 1075.
                    double dFullSuper = Units.RoundStation(superCurveInfo.m_dBeginRunoffStn + runOffLength + superCurveInfo.m_dBeginSuperAdj);
                    OutsideLaneResult.pFullSuper.SetCoordinates(dFullSuper, maxSuperRates[0]);
                    OutsideLaneResult.pFullSuper.SuperType = RDSuperPointType.FullSuper;

                    // With a positive runout length in use, the normal crown lies that far before
                    // the zero-slope point. Otherwise it continues the runoff's rate of slope
                    // change past zero: full − runoff + runoff × nc / e. With 1075, 75, nc -0.02
                    // and e 0.06 that is 1000 − 25 = 975.
                    if (superCurveInfo.m_bUseRunoutLength && superCurveInfo.m_dBeginRunout > 0.0)
                        OutsideLaneResult.pNormalCrown.SetCoordinates(dFullSuper - runOffLength - superCurveInfo.m_dBeginRunout, normCross);
                    else
                        OutsideLaneResult.pNormalCrown.SetCoordinates(dFullSuper - runOffLength + runOffLength * normCross / maxSuperRates[0], normCross);
                    OutsideLaneResult.pNormalCrown.SuperType = RDSuperPointType.NormalCrown;
                    // A reverse crown point is added when the slopes differ and either |nc / e| <
                    // 1 or e equals −nc. It sits where the slope reaches −nc: 1000 + 75 × 0.333 =
                    // 1025, with slope 0.02. When |nc / e| ≥ 1 without equal magnitude, for
                    // example nc -0.02 and e 0.015, there is none. The test also passes for slopes
                    // of the same sign; CreateSuperelevationTransitions drops the point in that
                    // case.
                    if (!ComparisonHelpers.SlopesNearEqual(normCross, maxSuperRates[0]))
                    {
                        if (Math.Abs(normCross / maxSuperRates[0]) < 1 || ComparisonHelpers.SlopesNearEqual(-normCross, maxSuperRates[0]))
                        {
                            //full superelevation slope is not within double precision tolerance of normal crown, 
                            //and normal crown could be a reverse crown to reach full superelevation slope
                            OutsideLaneResult.pReverseCrown.SetCoordinates(dFullSuper - runOffLength + runOffLength * Math.Abs(normCross / maxSuperRates[0]), -normCross);
                            OutsideLaneResult.pReverseCrown.SuperType = RDSuperPointType.ReverseCrown;
                        }
                        else
                        {
                            //no reverse crown
                            OutsideLaneResult.pReverseCrown = null;
                        }
                    }
                    else
                    {
                        //no reverse crown
                        OutsideLaneResult.pReverseCrown = null;
                    }
                    if (!ComparisonHelpers.SlopesNearEqual(normCross, maxSuperRates[0]))
                    {
                        // The zero-slope point is the runoff start, full − runoff (1000 in the
                        // example); it is null when the two slopes are already equal.
                        OutsideLaneResult.pZeroSlope.SetCoordinates(dFullSuper - runOffLength, 0);
                        OutsideLaneResult.pZeroSlope.SuperType = RDSuperPointType.SuperRunoff;
                    }
                    else
                    {
                        OutsideLaneResult.pZeroSlope = null;
                    }
                    // Globals and log receive the entry stations. A missing zero slope or reverse
                    // crown leaves the previous value of its global in the dictionary.
                    AddUpdateGlobalVariable("RunoutStation", Convert.ToString(OutsideLaneResult.pNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                    m_logWriter.AddStationElementToCurrent("RunoutStation", OutsideLaneResult.pNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    if (OutsideLaneResult.pZeroSlope != null)
                    {
                        AddUpdateGlobalVariable("RunoffStation", Convert.ToString(OutsideLaneResult.pZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        m_logWriter.AddStationElementToCurrent("RunoffStation", OutsideLaneResult.pZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    }
                    if (OutsideLaneResult.pReverseCrown != null)
                    {
                        AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(OutsideLaneResult.pReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        m_logWriter.AddStationElementToCurrent("ReverseCrownStation", OutsideLaneResult.pReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    }
                    AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(OutsideLaneResult.pFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));

                    m_logWriter.AddStationElementToCurrent("FullSuperStation", OutsideLaneResult.pFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);

                    m_logWriter.CurrentElement = curveSetLoggerElement;
                    // Exit-end stations go under an EndOfCurveCalculations element, made current
                    // after returning to the curve set element.
                    XmlElement endOfCurveElement = m_logWriter.AddElementToCurrentElement("EndOfCurveCalculations");
                    m_logWriter.CurrentElement = endOfCurveElement;
                    // The exit end mirrors the entry around the last arc; the exit SpiralLength
                    // global is stored negated.
                    if (superCurveInfo.m_bUseSpiralLength && superCurveInfo.m_dEndSpiralLen > 0.0)
                    {
                        AddUpdateGlobalVariable("SpiralExists", "true");
                        AddUpdateGlobalVariable("SpiralLength", Convert.ToString(-superCurveInfo.m_dEndSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                        if (superCurveInfo.m_bTransitionLengthIsTotal)
                        {
                            if (0.0 != maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1] - normCross)
                            {
                                // Same ratio as the entry, using the last arc's rate.
                                runOffLength = superCurveInfo.m_dEndSpiralLen * maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1] / (maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1] - normCross);
                            }
                            else
                            {
                                runOffLength = 0;
                            }
                            // For total-transition spirals, the exit runoff ends this far after
                            // the last arc's stop station; otherwise SuperCurveInfo's end runoff
                            // station is kept.
                            superCurveInfo.m_dEndRunoffStn = superCurveInfo.m_generalInfo.m_dStopCirStns[superCurveInfo.m_generalInfo.m_nArcs - 1] + runOffLength;
                        }
                        else
                        {
                            runOffLength = superCurveInfo.m_dEndSpiralLen;
                        }
                    }
                    else
                    {
                        AddUpdateGlobalVariable("SpiralExists", "false");
                        AddUpdateGlobalVariable("SpiralLength", "0.0");
                        runOffLength = superCurveInfo.m_dEndRunoff;
                    }
                    OutsideLaneResult.dOutRunOffLength = runOffLength;
                    // The exit points are logged under the same names as the entry points,
                    // StartOfSpiralStation and StartOfArcStation, with the stop stations as
                    // values.
                    m_logWriter.AddStationElementToCurrent("StartOfSpiralStation", superCurveInfo.m_generalInfo.m_dStopStn, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    m_logWriter.AddStationElementToCurrent("StartOfArcStation", superCurveInfo.m_generalInfo.m_dStopCirStns[superCurveInfo.m_generalInfo.m_nArcs - 1], Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(superCurveInfo.m_generalInfo.m_dStopStn, System.Globalization.CultureInfo.InvariantCulture));
                    AddUpdateGlobalVariable("StartOfArc", Convert.ToString(superCurveInfo.m_generalInfo.m_dStopCirStns[superCurveInfo.m_generalInfo.m_nArcs - 1], System.Globalization.CultureInfo.InvariantCulture));
                    // Exit full super = runoff end − adjustment − runoff, rounded. An end of 2075,
                    // adjustment of 0 and runoff of 75 give 2000.
                    double dEndFullSuper = Units.RoundStation(superCurveInfo.m_dEndRunoffStn - superCurveInfo.m_dEndSuperAdj - runOffLength);
                    OutsideLaneResult.pEndFullSuper.SetCoordinates(dEndFullSuper, maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]);
                    OutsideLaneResult.pEndFullSuper.SuperType = RDSuperPointType.FullSuper;

                    // With several arcs, each change of rate between adjacent arcs gets two
                    // full-super points. The entry's slope change per station is (e − nc) / (full
                    // − normal crown): 0.08 / 100 = 0.0008 in the example, or 0 if the two
                    // stations coincide. A change from 0.06 to 0.04 then needs 0.02 / 0.0008 = 25
                    // stations, split as 12.5 before the first arc's stop and 12.5 after the next
                    // arc's start.
                    if (superCurveInfo.m_generalInfo.m_nArcs > 1)
                    {
                        double runoutStation, ecrossSlope;
                        OutsideLaneResult.pNormalCrown.GetCoordinates(out runoutStation, out ecrossSlope);
                        double fullSuperStation, efullSuperRate;
                        OutsideLaneResult.pFullSuper.GetCoordinates(out fullSuperStation, out efullSuperRate);
                        double eRate = (runoutStation == fullSuperStation) ? 0 : (efullSuperRate - ecrossSlope) / (fullSuperStation - runoutStation);

                        for (int i = 0; i < superCurveInfo.m_generalInfo.m_nArcs - 1; i++)
                        {
                            double dSlope = maxSuperRates[i + 1] - maxSuperRates[i];
                            double runoff = 0;
                            double halfVectorSlope = 0;
                            if (eRate != 0)
                            {
                                runoff = dSlope / eRate;
                                halfVectorSlope = System.Math.Abs(0.5 * runoff);
                            }
                            // The indexes 2i and 2i+1 assume pIntermediateFS held nothing before
                            // this loop.
                            OutsideLaneResult.pIntermediateFS.Add(new TransitionDataHolder());
                            OutsideLaneResult.pIntermediateFS[2 * i].CurveSetID = superCurveInfo.m_generalInfo.m_curveSetID;
                            OutsideLaneResult.pIntermediateFS[2 * i].SetCoordinates(superCurveInfo.m_generalInfo.m_dStopCirStns[i] - halfVectorSlope, maxSuperRates[i]);
                            OutsideLaneResult.pIntermediateFS[2 * i].SuperType = RDSuperPointType.FullSuper;
                            OutsideLaneResult.pIntermediateFS.Add(new TransitionDataHolder());
                            OutsideLaneResult.pIntermediateFS[2 * i + 1].CurveSetID = superCurveInfo.m_generalInfo.m_curveSetID;
                            OutsideLaneResult.pIntermediateFS[2 * i + 1].SetCoordinates(superCurveInfo.m_generalInfo.m_dStartCirStns[i + 1] + halfVectorSlope, maxSuperRates[i + 1]);
                            OutsideLaneResult.pIntermediateFS[2 * i + 1].SuperType = RDSuperPointType.FullSuper;
                        }

                    }
                    // The exit reverse crown comes before the exit zero slope: full + runoff −
                    // runoff × |nc / e| gives 2000 + 75 − 25 = 2050. It is created under the same
                    // conditions as the entry point.
                    if (!ComparisonHelpers.SlopesNearEqual(normCross,maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]))
                    {
                        if (Math.Abs(normCross / maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]) < 1 || ComparisonHelpers.SlopesNearEqual(-normCross, maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]))
                        {
                            OutsideLaneResult.pEndReverseCrown.SetCoordinates(dEndFullSuper + runOffLength - runOffLength * Math.Abs(normCross / maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]), -normCross);
                            OutsideLaneResult.pEndReverseCrown.SuperType = RDSuperPointType.ReverseCrown;
                        }
                        else
                        {
                            OutsideLaneResult.pEndReverseCrown = null;
                        }
                    }
                    else
                    {
                        OutsideLaneResult.pEndReverseCrown = null;
                    }
                    // The exit normal crown lies after the zero slope, by the runout length or by
                    // runoff × nc / e continued past zero: 2075 + 25 = 2100 in the example.
                    if (superCurveInfo.m_bUseRunoutLength && superCurveInfo.m_dEndRunout > 0.0)
                        OutsideLaneResult.pEndNormalCrown.SetCoordinates(dEndFullSuper + runOffLength + superCurveInfo.m_dEndRunout, normCross);
                    else
                        OutsideLaneResult.pEndNormalCrown.SetCoordinates(dEndFullSuper + runOffLength - runOffLength * (normCross / maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]), normCross);
                    OutsideLaneResult.pEndNormalCrown.SuperType = RDSuperPointType.NormalCrown;
                    if (!ComparisonHelpers.SlopesNearEqual(normCross,maxSuperRates[superCurveInfo.m_generalInfo.m_nArcs - 1]))
                    {
                        // Exit zero slope at full + runoff, 2075 in the example.
                        OutsideLaneResult.pEndZeroSlope.SetCoordinates(dEndFullSuper + runOffLength, 0);
                        OutsideLaneResult.pEndZeroSlope.SuperType = RDSuperPointType.SuperRunoff;
                    }
                    else
                    {
                        OutsideLaneResult.pEndZeroSlope = null;
                    }
                    // Exit values overwrite the entry globals. After the loop, the globals hold
                    // the last curve set's exit stations until later steps set them again.
                    AddUpdateGlobalVariable("RunoutStation", Convert.ToString(OutsideLaneResult.pEndNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                    m_logWriter.AddStationElementToCurrent("RunoutStation", OutsideLaneResult.pEndNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    if (OutsideLaneResult.pEndZeroSlope != null)
                    {
                        AddUpdateGlobalVariable("RunoffStation", Convert.ToString(OutsideLaneResult.pEndZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        m_logWriter.AddStationElementToCurrent("RunoffStation", OutsideLaneResult.pEndZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    }

                    if (OutsideLaneResult.pEndReverseCrown != null)
                    {
                        AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(OutsideLaneResult.pEndReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        m_logWriter.AddStationElementToCurrent("ReverseCrownStation", OutsideLaneResult.pEndReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    }
                    AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(OutsideLaneResult.pEndFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                    m_logWriter.AddStationElementToCurrent("FullSuperStation", OutsideLaneResult.pEndFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                    // Remembered so CustomizeStandardStations can log under this curve set.
                    OutsideLaneResult.m_xmlCurveSetLoggerElement = curveSetLoggerElement;

                    // Called after every point is set, so it sees the final positions produced by
                    // this step.
                    OutsideLaneResult.CreateTransitions();
                }

                m_logWriter.CurrentElement = curveSetsLoggerElement;

                // Order matters: overlap adjustment sees stations already customized, custom key
                // stations see the adjusted ones, and transitions are built from the final values.
                CustomizeStandardStations(outsideLaneResults);

                if (m_transitionOverlapOptions != null)
                {
                    // Overlap adjustment runs only when the file has a TransitionOverlapOptions
                    // section; its log goes under the lane set element.
                    XmlElement overlapAdjustmentsLoggerElement = m_logWriter.AddElementToElement(laneSetLoggerElement, "OverlapAdjustments");
                    m_logWriter.CurrentElement = overlapAdjustmentsLoggerElement;
                    AdjustTransitionsForOverlaps(m_transitionOverlapOptions, outsideLaneResults);
                }
                AddCustomKeyStations(outsideLaneResults);
                // Restores and re-pivots this lane set's lanes while copying, using the lane list
                // saved at the start of the lane set.
                CreateSuperelevationTransitions(outsideLaneResults, superRangeLaneSet, originalLaneSet);
            }
            if (m_logWriter != null)
            {
                // The log fragment is attached to the section before the writer is closed.
                Rule.TargetSuperElevationSection.XmlComputationFragment = m_logWriter.XmlFragment;

                m_logWriter.Close();
            }
            return "";
        }

        /// <summary>
        /// Turns each OutsideLaneCurveSet into transition entities on the outside lane's named
        /// entity. Each key point inside the section becomes a transition, and zero slope and
        /// reverse crown are tied to their neighbours by constraints. Start and end points are
        /// added for the first and last curve sets, and transitions sharing a distance are thinned.
        /// The result is copied to the other lanes; finally, transitions outside each entity's
        /// range are removed.
        /// </summary>
        private void CreateSuperelevationTransitions(List<OutsideLaneCurveSet> outsideLaneResults, SuperRangeLaneSet parentLaneSet, List<SuperElevationHelpers.LaneInfo> originalLaneSet)
        {
            int curveID = 0;
            // Section limits are in the same display units as the stored stations; each station is
            // converted back to metric only when its transition is added.
            double sectionStart = Units.ConvertFromMetric(Rule.StartDistance);
            double sectionStop = Units.ConvertFromMetric(Rule.EndDistance);

            foreach (OutsideLaneCurveSet outsideLaneCurveSet in outsideLaneResults)
            {

                // curveID is 1-based over the results list, so it counts only curve sets that
                // produced results, unlike the id logged in Compute.
                curveID++;
                List<SuperElevationTransitionEntity> outsideTransitions = new List<SuperElevationTransitionEntity>();
                double nonLinearLength = TransitionOptions.NonLinearLength;
                // One transition type and non-linear length from the options apply to every
                // transition of this curve set.
                OptionEntry<SuperElevationTransitionType> transitionType = new OptionEntry<SuperElevationTransitionType>(TransitionOptions.StringToSuperelevationTransitionType(TransitionOptions.TransitionType));

                OptionEntry<RDSuperPointType> typePoint = null;
                SuperElevationTransitionEntity transitionNormalCrown = null;
                if (outsideLaneCurveSet.pNormalCrown != null)
                {
                    // Points outside the section, with the bounds counted as inside, get no
                    // transition; their variable stays null for the constraint steps below.
                    if (outsideLaneCurveSet.pNormalCrown.Station >= sectionStart && outsideLaneCurveSet.pNormalCrown.Station <= sectionStop)
                    {
                        typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pNormalCrown.SuperType);
                        transitionNormalCrown = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pNormalCrown.Station), 4), new SlopeEntry(outsideLaneCurveSet.pNormalCrown.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                        transitionNormalCrown.CurveSetID = curveID;
                        transitionNormalCrown.OverlapAdjustmentType = outsideLaneCurveSet.pNormalCrown.OverlapAdjustmentType;
                        transitionNormalCrown.AdjustedForCustomization = outsideLaneCurveSet.pNormalCrown.IsCustomized;
                        outsideTransitions.Add(transitionNormalCrown);
                    }
                }
                SuperElevationTransitionEntity transitionZeroSlope = null;
                SuperElevationTransitionEntity transitionReverseCrown = null;
                // Zero slope and reverse crown are used only when normal crown and full super have
                // opposite signs. -0.02 × 0.06 < 0 keeps them; -0.02 × -0.06 > 0 sets both to null
                // on the result object.
                if (outsideLaneCurveSet.dNormalCrown * outsideLaneCurveSet.pFullSuper.ERate < 0)
                {
                    if (outsideLaneCurveSet.pZeroSlope != null)
                    {
                        if (outsideLaneCurveSet.pZeroSlope.Station >= sectionStart && outsideLaneCurveSet.pZeroSlope.Station <= sectionStop)
                        {
                            typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pZeroSlope.SuperType);
                            transitionZeroSlope = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pZeroSlope.Station), 4), new SlopeEntry(outsideLaneCurveSet.pZeroSlope.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                            transitionZeroSlope.CurveSetID = curveID;
                            transitionZeroSlope.OverlapAdjustmentType = outsideLaneCurveSet.pZeroSlope.OverlapAdjustmentType;
                            transitionZeroSlope.AdjustedForCustomization = outsideLaneCurveSet.pZeroSlope.IsCustomized;
                            outsideTransitions.Add(transitionZeroSlope);
                        }
                    }
                    if (outsideLaneCurveSet.pReverseCrown != null)
                    {
                        if (outsideLaneCurveSet.pReverseCrown.Station >= sectionStart && outsideLaneCurveSet.pReverseCrown.Station <= sectionStop)
                        {
                            typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pReverseCrown.SuperType);
                            transitionReverseCrown = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pReverseCrown.Station), 4), new SlopeEntry(outsideLaneCurveSet.pReverseCrown.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                            transitionReverseCrown.CurveSetID = curveID;
                            transitionReverseCrown.OverlapAdjustmentType = outsideLaneCurveSet.pReverseCrown.OverlapAdjustmentType;
                            transitionReverseCrown.AdjustedForCustomization = outsideLaneCurveSet.pReverseCrown.IsCustomized;
                            outsideTransitions.Add(transitionReverseCrown);
                        }
                    }
                }
                else
                {
                    outsideLaneCurveSet.pZeroSlope = null;
                    outsideLaneCurveSet.pReverseCrown = null;
                }
                SuperElevationTransitionEntity transitionFullSuper = null;
                // The entry full super is the reference for the constraints below and for the
                // first intermediate point's slope.
                if (outsideLaneCurveSet.pFullSuper.Station >= sectionStart && outsideLaneCurveSet.pFullSuper.Station <= sectionStop)
                {
                    typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pFullSuper.SuperType);
                    transitionFullSuper = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pFullSuper.Station), 4), new SlopeEntry(outsideLaneCurveSet.pFullSuper.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                    transitionFullSuper.CurveSetID = curveID;
                    transitionFullSuper.OverlapAdjustmentType = outsideLaneCurveSet.pFullSuper.OverlapAdjustmentType;
                    transitionFullSuper.AdjustedForCustomization = outsideLaneCurveSet.pFullSuper.IsCustomized;
                    outsideTransitions.Add(transitionFullSuper);
                }

                // Constraints are set only between transitions that were actually created, that
                // is, points inside the section.
                if (transitionZeroSlope != null)
                {
                    if (transitionNormalCrown != null)
                    {
                        // Zero slope is pinned to normal crown by a fixed offset when a runout
                        // length is in use or any of the points involved was customized or
                        // custom-adjusted. The offset is the current station difference, in
                        // metric: zero slope at 1000 and normal crown at 975 give 25 before
                        // conversion. Otherwise a vector-slope constraint between normal crown and
                        // full super, with 0.0, is set.
                        if (outsideLaneCurveSet.superCurveInfo.m_bUseRunoutLength ||
                            outsideLaneCurveSet.pNormalCrown.IsCustomized ||
                            outsideLaneCurveSet.pZeroSlope.IsCustomized ||
                            outsideLaneCurveSet.pZeroSlope.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.Custom ||
                            outsideLaneCurveSet.pFullSuper.IsCustomized)
                        {
                            transitionZeroSlope.SetDistanceConstraint(typeDistanceOffset, transitionNormalCrown, null, new DoubleEntry(Units.ConvertToMetric(outsideLaneCurveSet.pZeroSlope.Station - outsideLaneCurveSet.pNormalCrown.Station)));
                        }
                        else
                        {
                            transitionZeroSlope.SetDistanceConstraint(typeDistanceVectorSlope, transitionNormalCrown, transitionFullSuper, new DoubleEntry(0.0));
                        }
                    }
                    // The reverse crown is tied to the zero slope the same way, except that using
                    // a runout length does not force the fixed offset here.
                    if (transitionReverseCrown != null)
                    {

                        if (outsideLaneCurveSet.pReverseCrown.IsCustomized ||
                            outsideLaneCurveSet.pReverseCrown.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.Custom ||
                            outsideLaneCurveSet.pZeroSlope.IsCustomized ||
                            outsideLaneCurveSet.pFullSuper.IsCustomized)
                        {
                            transitionReverseCrown.SetDistanceConstraint(typeDistanceOffset, transitionZeroSlope, null, new DoubleEntry(Units.ConvertToMetric(outsideLaneCurveSet.pReverseCrown.Station - outsideLaneCurveSet.pZeroSlope.Station)));
                        }
                        else
                        {
                            transitionReverseCrown.SetDistanceConstraint(typeDistanceVectorSlope, transitionZeroSlope, transitionFullSuper, new DoubleEntry(0.0));
                        }
                    }
                }
                SuperElevationTransitionEntity transitionIntermediate = null;
                SuperElevationTransitionEntity transitionEndFullSuper, transitionEndReverseCrown, transitionEndZeroSlope, transitionEndNormalCrown;
                bool startOfSection, endOfSection;
                // Walks the arc junctions. The first point of each pair takes its cross slope from
                // the entry full super at the first junction, and from the previous junction's
                // second point after that. transitionIntermediate carries that second point
                // forward; it may be null when the point fell outside the section.
                for (int i = 0; i < outsideLaneCurveSet.superCurveInfo.m_generalInfo.m_nArcs - 1; i++)
                {
                    SuperElevationTransitionEntity transitionIntermediate1 = null;
                    SuperElevationTransitionEntity transitionIntermediate2 = null;
                    if (outsideLaneCurveSet.pIntermediateFS[2 * i].Station >= sectionStart && outsideLaneCurveSet.pIntermediateFS[2 * i].Station <= sectionStop)
                    {
                        typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pIntermediateFS[2 * i].SuperType);
                        transitionIntermediate1 = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pIntermediateFS[2 * i].Station), 4), new SlopeEntry(outsideLaneCurveSet.pIntermediateFS[2 * i].ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                        transitionIntermediate1.CurveSetID = curveID;
                        outsideTransitions.Add(transitionIntermediate1);
                    }
                    if (outsideLaneCurveSet.pIntermediateFS[2 * i + 1].Station >= sectionStart && outsideLaneCurveSet.pIntermediateFS[2 * i + 1].Station <= sectionStop)
                    {
                        typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pIntermediateFS[2 * i + 1].SuperType);
                        transitionIntermediate2 = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pIntermediateFS[2 * i + 1].Station), 4), new SlopeEntry(outsideLaneCurveSet.pIntermediateFS[2 * i + 1].ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                        transitionIntermediate2.CurveSetID = curveID;
                        outsideTransitions.Add(transitionIntermediate2);
                    }
                    if (i == 0)
                    {
                        if (transitionFullSuper != null && transitionIntermediate1 != null)
                            transitionIntermediate1.SetSlopeConstraint(typeSlopeCrossSlope, null, transitionFullSuper, null);
                    }
                    else if (transitionIntermediate1 != null && transitionIntermediate != null)
                    {
                        transitionIntermediate1.SetSlopeConstraint(typeSlopeCrossSlope, null, transitionIntermediate, null);
                    }
                    transitionIntermediate = transitionIntermediate2;
                }
                transitionEndFullSuper = null;
                // The exit full super takes its slope from the entry full super when there is one
                // arc, or from the last intermediate point when there are several.
                if (outsideLaneCurveSet.pEndFullSuper.Station >= sectionStart && outsideLaneCurveSet.pEndFullSuper.Station <= sectionStop)
                {
                    typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pEndFullSuper.SuperType);
                    transitionEndFullSuper = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndFullSuper.Station), 4), new SlopeEntry(outsideLaneCurveSet.pEndFullSuper.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                    transitionEndFullSuper.CurveSetID = curveID;
                    transitionEndFullSuper.OverlapAdjustmentType = outsideLaneCurveSet.pEndFullSuper.OverlapAdjustmentType;
                    transitionEndFullSuper.AdjustedForCustomization = outsideLaneCurveSet.pEndFullSuper.IsCustomized;
                    outsideTransitions.Add(transitionEndFullSuper);
                    if (outsideLaneCurveSet.superCurveInfo.m_generalInfo.m_nArcs <= 1)
                    {
                        transitionEndFullSuper.SetSlopeConstraint(typeSlopeCrossSlope, null, transitionFullSuper, null);
                    }
                    else
                    {
                        transitionEndFullSuper.SetSlopeConstraint(typeSlopeCrossSlope, null, transitionIntermediate, null);
                    }
                }
                transitionEndReverseCrown = null;
                transitionEndZeroSlope = null;
                // Same opposite-sign test as the entry, and it also uses the entry full super's
                // rate.
                if (outsideLaneCurveSet.dNormalCrown * outsideLaneCurveSet.pFullSuper.ERate < 0)
                {
                    if (outsideLaneCurveSet.pEndReverseCrown != null)
                    {
                        if (outsideLaneCurveSet.pEndReverseCrown.Station >= sectionStart && outsideLaneCurveSet.pEndReverseCrown.Station <= sectionStop)
                        {
                            typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pEndReverseCrown.SuperType);
                            transitionEndReverseCrown = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndReverseCrown.Station), 4), new SlopeEntry(outsideLaneCurveSet.pEndReverseCrown.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                            transitionEndReverseCrown.CurveSetID = curveID;
                            transitionEndReverseCrown.OverlapAdjustmentType = outsideLaneCurveSet.pEndReverseCrown.OverlapAdjustmentType;
                            transitionEndReverseCrown.AdjustedForCustomization = outsideLaneCurveSet.pEndReverseCrown.IsCustomized;
                            outsideTransitions.Add(transitionEndReverseCrown);

                        }
                    }
                    if (outsideLaneCurveSet.pEndZeroSlope != null)
                    {
                        if (outsideLaneCurveSet.pEndZeroSlope.Station >= sectionStart && outsideLaneCurveSet.pEndZeroSlope.Station <= sectionStop)
                        {
                            typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pEndZeroSlope.SuperType);
                            transitionEndZeroSlope = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndZeroSlope.Station), 4), new SlopeEntry(outsideLaneCurveSet.pEndZeroSlope.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                            transitionEndZeroSlope.CurveSetID = curveID;
                            transitionEndZeroSlope.OverlapAdjustmentType = outsideLaneCurveSet.pEndZeroSlope.OverlapAdjustmentType;
                            transitionEndZeroSlope.AdjustedForCustomization = outsideLaneCurveSet.pEndZeroSlope.IsCustomized;
                            outsideTransitions.Add(transitionEndZeroSlope);
                        }
                    }
                }
                else
                {
                    outsideLaneCurveSet.pEndReverseCrown = null;
                    outsideLaneCurveSet.pEndZeroSlope = null;
                }
                transitionEndNormalCrown = null;
                if (outsideLaneCurveSet.pEndNormalCrown != null)
                {
                    if (outsideLaneCurveSet.pEndNormalCrown.Station >= sectionStart && outsideLaneCurveSet.pEndNormalCrown.Station <= sectionStop)
                    {
                        typePoint = new OptionEntry<RDSuperPointType>(outsideLaneCurveSet.pEndNormalCrown.SuperType);
                        transitionEndNormalCrown = outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndNormalCrown.Station), 4), new SlopeEntry(outsideLaneCurveSet.pEndNormalCrown.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                        transitionEndNormalCrown.CurveSetID = curveID;
                        transitionEndNormalCrown.OverlapAdjustmentType = outsideLaneCurveSet.pEndNormalCrown.OverlapAdjustmentType;
                        transitionEndNormalCrown.AdjustedForCustomization = outsideLaneCurveSet.pEndNormalCrown.IsCustomized;
                        outsideTransitions.Add(transitionEndNormalCrown);
                    }
                }
                if (transitionEndZeroSlope != null)
                {
                    if (transitionEndNormalCrown != null)
                    {
                        // Same rule as for the entry zero slope, except that the vector-slope
                        // constraint needs the exit full super transition to exist.
                        if (outsideLaneCurveSet.superCurveInfo.m_bUseRunoutLength ||
                            outsideLaneCurveSet.pEndZeroSlope.IsCustomized ||
                            outsideLaneCurveSet.pEndZeroSlope.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.Custom ||
                            outsideLaneCurveSet.pEndNormalCrown.IsCustomized ||
                            outsideLaneCurveSet.pEndFullSuper.IsCustomized)
                        {
                            transitionEndZeroSlope.SetDistanceConstraint(typeDistanceOffset, transitionEndNormalCrown, null, new DoubleEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndZeroSlope.Station - outsideLaneCurveSet.pEndNormalCrown.Station)));
                        }
                        else if (transitionEndFullSuper != null)
                        {
                            transitionEndZeroSlope.SetDistanceConstraint(typeDistanceVectorSlope, transitionEndNormalCrown, transitionEndFullSuper, new DoubleEntry(0.0));
                        }
                    }
                    if (transitionEndReverseCrown != null)
                    {

                        // Same rule as for the entry reverse crown, again needing the exit full
                        // super for the vector-slope case.
                        if (outsideLaneCurveSet.pEndReverseCrown.IsCustomized ||
                            outsideLaneCurveSet.pEndReverseCrown.OverlapAdjustmentType == SuperElevationOverlapAdjustmentType.Custom ||
                            outsideLaneCurveSet.pEndZeroSlope.IsCustomized ||
                            outsideLaneCurveSet.pEndFullSuper.IsCustomized)
                        {
                            transitionEndReverseCrown.SetDistanceConstraint(typeDistanceOffset, transitionEndZeroSlope, null, new DoubleEntry(Units.ConvertToMetric(outsideLaneCurveSet.pEndReverseCrown.Station - outsideLaneCurveSet.pEndZeroSlope.Station)));
                        }
                        else if (transitionEndFullSuper != null)
                        {
                            transitionEndReverseCrown.SetDistanceConstraint(typeDistanceVectorSlope, transitionEndZeroSlope, transitionEndFullSuper, new DoubleEntry(0.0));
                        }
                    }
                }
                // Custom key station points are added without constraints and are not put in
                // outsideTransitions, so they stay on the outside lane only.
                if (outsideLaneCurveSet.customStations != null)
                {
                    foreach (TransitionDataHolder h in outsideLaneCurveSet.customStations)
                    {
                        if (h.Station >= sectionStart && h.Station <= sectionStop)
                        {
                            typePoint = new OptionEntry<RDSuperPointType>(h.SuperType);
                            outsideLaneCurveSet.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(h.Station), 4), new SlopeEntry(h.ERate), outsideLaneCurveSet.pivotEdge, transitionType, typePoint, nonLinearLength, true);
                        }
                    }
                }

                // A single curve set is both first and last and gets both points. The start point
                // goes to the front of outsideTransitions and the end point to the back.
                if (curveID == 1)  //first curveset
                {
                    SuperElevationTransitionEntity start = VerifyStartPoint(outsideLaneCurveSet);
                    if (start != null)
                        outsideTransitions.Insert(0, start);
                }
                if (curveID == outsideLaneResults.Count)  //last curveset
                {
                    SuperElevationTransitionEntity end = VerifyEndPoint(outsideLaneCurveSet);
                    if (end != null)
                        outsideTransitions.Add(end);
                }
                // Removes transitions that share a distance with a neighbour in SuperTransitions.
                // When the distance equals the previous one's, the previous is removed unless it
                // is full super, in which case this one is. When it equals the next one's: if this
                // one's slope equals the previous slope, the next is removed unless it is full
                // super (then this one is); otherwise this one is removed unless it is full super
                // (then the next is). After each removal j steps back so the same position is
                // checked again.
                for (int j = 1; j <= outsideLaneCurveSet.superelevation.SuperTransitions.Count - 1; j++)
                {
                    int nSuperTransitions = outsideLaneCurveSet.superelevation.SuperTransitions.Count;
                    SuperElevationTransitionEntity thisTransition = outsideLaneCurveSet.superelevation.SuperTransitions[j] as SuperElevationTransitionEntity;
                    SuperElevationTransitionEntity prevTransition = outsideLaneCurveSet.superelevation.SuperTransitions[j - 1] as SuperElevationTransitionEntity;
                    // nextTransition is null at the last position; the count is re-read every pass
                    // because removals shrink the list.
                    SuperElevationTransitionEntity nextTransition = (j < nSuperTransitions - 1) ? outsideLaneCurveSet.superelevation.SuperTransitions[j + 1] as SuperElevationTransitionEntity: null;

                    // Exact equality of AdjustedDistance; distances that differ by any amount fall
                    // through to the later cases.
                    if (prevTransition.AdjustedDistance == thisTransition.AdjustedDistance)
                    {
                        if (prevTransition.RDPointType != RDSuperPointType.FullSuper)
                        {
                            outsideLaneCurveSet.superelevation.SuperTransitions.Remove(prevTransition);
                            outsideTransitions.Remove(prevTransition);
                        }
                        else
                        {
                            outsideLaneCurveSet.superelevation.SuperTransitions.Remove(thisTransition);
                            outsideTransitions.Remove(thisTransition);
                        }
                        j--;
                    }
                    else if (nextTransition != null && thisTransition.AdjustedDistance == nextTransition.AdjustedDistance)
                    {
                        if (ComparisonHelpers.SlopesNearEqual(thisTransition.CrossSlope, prevTransition.CrossSlope))
                        {
                            if (nextTransition.RDPointType != RDSuperPointType.FullSuper)
                            {
                                outsideLaneCurveSet.superelevation.SuperTransitions.Remove(nextTransition);
                                outsideTransitions.Remove(nextTransition);
                            }
                            else
                            {
                                outsideLaneCurveSet.superelevation.SuperTransitions.Remove(thisTransition);
                                outsideTransitions.Remove(thisTransition);
                            }
                            j--;
                        }
                        else
                        {
                            if (thisTransition.RDPointType != RDSuperPointType.FullSuper)
                            {
                                outsideLaneCurveSet.superelevation.SuperTransitions.Remove(thisTransition);
                                outsideTransitions.Remove(thisTransition);
                            }
                            else
                            {
                                outsideLaneCurveSet.superelevation.SuperTransitions.Remove(nextTransition);
                                outsideTransitions.Remove(nextTransition);
                            }
                            j--;
                        }
                    }
                    else if ((nextTransition != null) && (thisTransition.PivotEdge.Value != prevTransition.PivotEdge.Value) && (thisTransition.PivotEdge.Value != nextTransition.PivotEdge.Value))
                    {
                        // Applies when this transition's pivot edge differs from both neighbours'
                        // and its distance is within station tolerance of one of them. The one
                        // without a distance constraint is moved 0.001 away, so the two no longer
                        // coincide. If both are constrained, nothing changes.
                        if (ComparisonHelpers.StationsNearEqual(thisTransition.Distance, prevTransition.Distance))
                        {
                            if (thisTransition.DistanceConstraintType == SuperElevationDistanceConstraintType.None)
                            {
                                thisTransition.Distance = prevTransition.Distance - .001;
                            }
                            else if (prevTransition.DistanceConstraintType == SuperElevationDistanceConstraintType.None)
                            {
                                prevTransition.Distance = thisTransition.Distance + .001;
                            }
                        }
                        else if (ComparisonHelpers.StationsNearEqual(thisTransition.Distance, nextTransition.Distance))
                        {
                            if (thisTransition.DistanceConstraintType == SuperElevationDistanceConstraintType.None)
                            {
                                thisTransition.Distance = nextTransition.Distance + .001;
                            }
                            else if (nextTransition.DistanceConstraintType == SuperElevationDistanceConstraintType.None)
                            {
                                nextTransition.Distance = thisTransition.Distance - .001;
                            }
                        }
                    }
                }

                // The lane list and pivots are reset for this curve's direction before the other
                // lanes copy the outside lane's transitions.
                parentLaneSet.LaneSet = originalLaneSet;
                parentLaneSet.SetLanePivots(outsideLaneCurveSet.superCurveInfo.m_generalInfo.m_leftOrRight, Rule.PivotMethod);
                startOfSection = (curveID == 1);
                endOfSection = (curveID == outsideLaneResults.Count);

                // Curves with positive direction copy to lanes 1 onward, since lane 0 is the
                // outside lane. Otherwise copying runs from the next-to-last lane down to lane 0,
                // skipping the last lane, which is the outside lane.
                if (outsideLaneCurveSet.superCurveInfo.m_generalInfo.m_leftOrRight > 0)
                {
                    for (int i = 1; i < parentLaneSet.LaneSet.Count; i++)
                    {
                        SuperElevationHelpers.LaneInfo lane = parentLaneSet.LaneSet[i];
                        SuperElevationNamedEntity name = Rule.SuperElevationNameSet.Get(lane.Name) as SuperElevationNamedEntity;
                        name.CopyTransitions2(outsideTransitions, startOfSection, endOfSection, outsideLaneCurveSet.superCurveInfo.m_bUseRunoutLength, lane, curveID, transitionType, nonLinearLength, TransitionOptions.StartInsideLaneRotationWithOutside, outsideLaneCurveSet.dNormalCrown);
                    }
                }
                else
                {
                    for (int i = parentLaneSet.LaneSet.Count - 2; i >= 0; i--)
                    {
                        SuperElevationHelpers.LaneInfo lane = parentLaneSet.LaneSet[i];
                        SuperElevationNamedEntity name = Rule.SuperElevationNameSet.Get(lane.Name) as SuperElevationNamedEntity;
                        name.CopyTransitions2(outsideTransitions, startOfSection, endOfSection, outsideLaneCurveSet.superCurveInfo.m_bUseRunoutLength, lane, curveID, transitionType, nonLinearLength, TransitionOptions.StartInsideLaneRotationWithOutside, outsideLaneCurveSet.dNormalCrown);
                    }
                }
            }
            // Runs only after every curve set is processed; only the outside-lane entities are
            // trimmed here.
            foreach (OutsideLaneCurveSet outsideLaneCurveSet in outsideLaneResults)
            {
                 TrimOverflowPoints(outsideLaneCurveSet.superelevation);
            }
        }

        /// <summary>
        /// Makes sure the first curve set has a transition at the section start. If the entity has
        /// no transitions, the slope at the start is interpolated between the nearest calculated
        /// points on either side; null is returned if either is missing. Otherwise an existing
        /// transition at the start is returned as is. If no calculated point lies before the start,
        /// a NormalCrown point is added only when the first transition already has the normal
        /// slope. If one does, the slope is interpolated from it to the first transition.
        /// </summary>
        private SuperElevationTransitionEntity VerifyStartPoint(OutsideLaneCurveSet lane)
        {
            // True exactly when the entity has no transitions yet; this flag selects between the
            // two modes below.
            bool zeroSlopeExists = (lane.superelevation.SuperTransitions.Count == 0);

            bool needNewSlope = false;
            double sectionStart = Units.ConvertFromMetric(lane.superelevation.StartDistance);
            double newERate = 0;
            double priorStation = 0;
            double priorERate = 0;
            double nextStation = 0;
            double nextERate = 0;
            SuperElevationTransitionType transitionType = SuperElevationTransitionType.Linear;
            double nonLinearCurveLength = 0;
            OptionEntry<RDSuperPointType> typePoint = new OptionEntry<RDSuperPointType>(RDSuperPointType.StartPoint);
            TransitionDataHolder before = null;
            TransitionDataHolder after = null;
            foreach (TransitionDataHolder h in lane.CalculatedTransitions)
            {
                if (h != null)
                {
                    // before becomes the latest calculated point strictly before the start. after,
                    // collected only when the entity is empty, becomes the earliest point strictly
                    // after it. A point exactly at the start counts as neither.
                    if (h.Station < sectionStart)
                    {
                        needNewSlope = true;
                        if ((before == null) || ((before != null) && (h.Station > before.Station)))
                        {
                            before = h;
                        }
                    }
                    else if (zeroSlopeExists && (h.Station > sectionStart))
                    {
                        if ((after == null) || ((after.Station - sectionStart) > (h.Station - sectionStart)))
                        {
                            after = h;
                        }
                    }
                }
            }
            if (zeroSlopeExists && (after == null || before == null))
            {
                return null;
            }
            if (zeroSlopeExists)
            {
                priorStation = before.Station;
                priorERate = before.ERate;
                nextStation = after.Station;
                nextERate = after.ERate;
                transitionType = TransitionOptions.StringToSuperelevationTransitionType(TransitionOptions.TransitionType);
                nonLinearCurveLength = TransitionOptions.NonLinearLength;
            }
            else
            {
                // The first transition in sorted order; its metric distance is converted before it
                // is compared with the section start.
                SuperElevationTransitionEntity firstSuperTransition = lane.superelevation.SuperTransitionsSortedList[0];
                if (ComparisonHelpers.DistancesNearEqual(Units.ConvertFromMetric(firstSuperTransition.AdjustedDistance), sectionStart))
                {
                    return firstSuperTransition;
                }
                if (before == null)
                {
                    // With no calculated point before the start, a new point is added only if it
                    // can simply repeat a normal-crown slope; any other first slope gives null.
                    if (ComparisonHelpers.SlopesNearEqual(firstSuperTransition.CrossSlope, lane.dNormalCrown))
                    {
                        needNewSlope = false;
                        newERate = firstSuperTransition.CrossSlope;
                        typePoint = new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown);
                    }
                    else
                    {
                        return null;
                    }
                }
                else
                {
                    // Interpolates between the latest calculated point before the start and the
                    // first existing transition.
                    needNewSlope = true;
                    priorStation = before.Station;
                    priorERate = before.ERate;
                    nextStation = Units.ConvertFromMetric(firstSuperTransition.AdjustedDistance);
                    nextERate = firstSuperTransition.CrossSlope;
                }
                transitionType = firstSuperTransition.TransitionType.Value;
                nonLinearCurveLength = firstSuperTransition.NonLinearCurveLength;
            }
            // Linear interpolation to the section start. With the point before at 950 and slope
            // -0.02, the next point at 1000 and slope 0, and the start at 980, the slope is 0 −
            // 0.02 × 20 / 50 = -0.008.
            if (needNewSlope)
            {
                // Coinciding stations would divide by zero, so no point is added.
                if (nextStation - priorStation == 0.0)
                {
                    return null;
                }
                //Calculate erate at new station
                newERate = nextERate - ((nextERate - priorERate) * ((nextStation - sectionStart) / (nextStation - priorStation)));
            }
            // The new transition is typed StartPoint except in the normal-crown case. Transition
            // type and non-linear length come from the options when the entity was empty, and from
            // the first transition otherwise.
            return lane.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(sectionStart), 4), new SlopeEntry(newERate), lane.pivotEdge, new OptionEntry<SuperElevationTransitionType>(transitionType), typePoint, nonLinearCurveLength, true);
        }

        /// <summary>
        /// Mirror of VerifyStartPoint for the section end. The neighbouring points are the latest
        /// before and the earliest after the end, and an existing last transition at the end is
        /// returned unchanged.
        /// </summary>
        private SuperElevationTransitionEntity VerifyEndPoint(OutsideLaneCurveSet lane)
        {
            bool zeroSlopeExists = (lane.superelevation.SuperTransitions.Count == 0);
            bool needNewSlope = false;
            double sectionEnd = Units.ConvertFromMetric(lane.superelevation.EndDistance);
            double newERate = 0;
            double priorStation = 0;
            double priorERate = 0;
            double nextStation = 0;
            double nextERate = 0;
            SuperElevationTransitionType transitionType = SuperElevationTransitionType.Linear;
            double nonLinearCurveLength = 0;
            OptionEntry<RDSuperPointType> typePoint = new OptionEntry<RDSuperPointType>(RDSuperPointType.EndPoint);
            TransitionDataHolder before = null;
            TransitionDataHolder after = null;
            foreach (TransitionDataHolder h in lane.CalculatedTransitions)
            {
                if (h != null)
                {
                    // after becomes the earliest calculated point strictly past the end. before,
                    // collected only when the entity is empty, becomes the latest point strictly
                    // before it.
                    if (h.Station > sectionEnd)
                    {
                        needNewSlope = true;
                        if (((after == null) || ((after != null) && (h.Station < after.Station))))
                        {
                            after = h;
                        }
                    }
                    else if (zeroSlopeExists && (h.Station < sectionEnd))
                    {
                        if ((before == null) || ((sectionEnd - before.Station) > (sectionEnd - h.Station)))
                        {
                            before = h;
                        }
                    }
                }
            }
            if (zeroSlopeExists && (before == null || after == null))
            {
                return null;
            }
            if (zeroSlopeExists)
            {
                priorStation = before.Station;
                priorERate = before.ERate;
                nextStation = after.Station;
                nextERate = after.ERate;
                transitionType = TransitionOptions.StringToSuperelevationTransitionType(TransitionOptions.TransitionType);
                nonLinearCurveLength = TransitionOptions.NonLinearLength;
            }
            else
            {
                // Takes the last entry of the sorted list, indexed with SuperTransitions' count,
                // so the two lists must hold the same transitions.
                SuperElevationTransitionEntity lastSuperTransition = lane.superelevation.SuperTransitionsSortedList[lane.superelevation.SuperTransitions.Count - 1];
                if (ComparisonHelpers.DistancesNearEqual(Units.ConvertFromMetric(lastSuperTransition.AdjustedDistance), sectionEnd))
                {
                    return lastSuperTransition;
                }
                if (after == null)
                {
                    if (ComparisonHelpers.SlopesNearEqual(lastSuperTransition.CrossSlope, lane.dNormalCrown))
                    {
                        needNewSlope = false;
                        newERate = lastSuperTransition.CrossSlope;
                        typePoint = new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown);
                    }
                    else
                    {
                        return null;
                    }
                }
                else
                {
                    // Interpolates from the last existing transition to the earliest calculated
                    // point past the end.
                    needNewSlope = true;
                    priorStation = Units.ConvertFromMetric(lastSuperTransition.AdjustedDistance);
                    priorERate = lastSuperTransition.CrossSlope;
                    nextStation = after.Station;
                    nextERate = after.ERate;
                }
                transitionType = lastSuperTransition.TransitionType.Value;
                nonLinearCurveLength = lastSuperTransition.NonLinearCurveLength;
            }
            // With the last transition at 2075 and slope 0, the next calculated point at 2100 with
            // slope -0.02, and the end at 2090, the slope is -0.02 + 0.02 × 10 / 25 = -0.012.
            if (needNewSlope)
            {
                if (nextStation - priorStation == 0.0)
                {
                    return null;
                }
                //Calculate erate at new station
                newERate = nextERate - ((nextERate - priorERate) * ((nextStation - sectionEnd) / (nextStation - priorStation)));
            }
            return lane.superelevation.AddSuperTransition(new DistanceAlongEntry(Units.ConvertToMetric(sectionEnd), 4), new SlopeEntry(newERate), lane.pivotEdge, new OptionEntry<SuperElevationTransitionType>(transitionType), typePoint, nonLinearCurveLength, true);
        }

        /// <summary>
        /// Removes transitions whose adjusted distance is negative, or beyond the entity's adjusted
        /// end distance by more than the distance tolerance; a transition at the end within
        /// tolerance is kept.
        /// </summary>
        private void TrimOverflowPoints(SuperElevationNamedEntity superelevation)
        {
            if (superelevation == null) return;
            List<SuperElevationTransitionEntity> bad = new List<SuperElevationTransitionEntity>();
            foreach (SuperElevationTransitionEntity entity in superelevation.SuperTransitionsSortedList)
            {
                if (entity.AdjustedDistance < 0)
                {
                    bad.Add(entity);
                }
                else if (entity.AdjustedDistance > superelevation.AdjustedEndDistance && !ComparisonHelpers.DistancesNearEqual(entity.AdjustedDistance, superelevation.AdjustedEndDistance))
                {
                    bad.Add(entity);
                }
            }
            // Removal happens after the scan, so the list being enumerated is not changed during
            // the enumeration.
            foreach (SuperElevationTransitionEntity b in bad)
            {
                superelevation.SuperTransitions.Remove(b);
            }
        }

        /// <summary>
        /// Runs when custom key stations include standard stations. For each superelevated curve
        /// set, it lets CustomKeyStations re-place the normal crown, zero slope, reverse crown and
        /// full super points, entry and exit separately, with the globals first set to that end's
        /// stations. The points are edited in place, so the results stay on the OutsideLaneCurveSet
        /// objects.
        /// </summary>
        private void CustomizeStandardStations(List<OutsideLaneCurveSet> outsideLaneResults)
        {
            if (CustomKeyStations != null && CustomKeyStations.StandardStationsInCustomList())
            {
                int curveSetId = 0;
                foreach (OutsideLaneCurveSet calculation in outsideLaneResults)
                {
                    curveSetId++;
                    // Logs under the curve set element remembered in Compute.
                    m_logWriter.CurrentElement = calculation.m_xmlCurveSetLoggerElement;
                    // Curve sets whose first-arc rate is normal crown or zero are left alone.
                    if (!IsNormalCrownOrZeroCrossSlope(calculation.superCurveInfo.m_generalInfo.m_dMaxSuperRates[0]))
                    {
                        XmlElement customizeElement = m_logWriter.AddElementToCurrentElement("StandardStationCustomization");
                        m_logWriter.CurrentElement = customizeElement;
                        XmlElement startOfCurve = m_logWriter.AddElementToCurrentElement("StartOfCurve");
                        m_logWriter.CurrentElement = startOfCurve;
                        // The entry globals are set again here, because Compute left the exit
                        // values of the last curve set in the dictionary.
                        if (calculation.superCurveInfo.m_bUseSpiralLength && calculation.superCurveInfo.m_dBeginSpiralLen > 0)
                        {
                            AddUpdateGlobalVariable("SpiralExists", "true");
                            AddUpdateGlobalVariable("SpiralLength", Convert.ToString(calculation.superCurveInfo.m_dBeginSpiralLen, System.Globalization.CultureInfo.InvariantCulture));

                        }
                        else
                        {
                            AddUpdateGlobalVariable("SpiralExists", "false");
                            AddUpdateGlobalVariable("SpiralLength", "0.0");

                        }
                        // Points are listed from normal crown to full super, which is ascending
                        // station order at the entry: 975, 1000, 1025, 1075 in the example.
                        List<TransitionDataHolder> standardTransitionList = new List<TransitionDataHolder>();
                        if (calculation.pNormalCrown != null)
                        {
                            standardTransitionList.Add(calculation.pNormalCrown);
                            AddUpdateGlobalVariable("RunoutStation", Convert.ToString(calculation.pNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }

                        if (calculation.pZeroSlope != null)
                        {
                            standardTransitionList.Add(calculation.pZeroSlope);
                            AddUpdateGlobalVariable("RunoffStation", Convert.ToString(calculation.pZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pReverseCrown != null)
                        {
                            standardTransitionList.Add(calculation.pReverseCrown);
                            AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(calculation.pReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(calculation.pFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                        standardTransitionList.Add(calculation.pFullSuper);

                        AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStartStn, System.Globalization.CultureInfo.InvariantCulture));
                        AddUpdateGlobalVariable("StartOfArc", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStartCirStns[0], System.Globalization.CultureInfo.InvariantCulture));

                        // ComputedTransitionLength comes from SuperCurveInfo's start table length
                        // here, whereas AddCustomKeyStations uses dInRunOffLength.
                        AddUpdateGlobalVariable("ComputedTransitionLength", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dLaneStartTableLength, System.Globalization.CultureInfo.InvariantCulture));
                        CustomKeyStations.EvaluateStandardStations(standardTransitionList, m_logWriter, false);

                        m_logWriter.CurrentElement = customizeElement;
                        XmlElement endOfCurve = m_logWriter.AddElementToCurrentElement("EndOfCurve");
                        m_logWriter.CurrentElement = endOfCurve;
                        standardTransitionList.Clear();
                        // The exit SpiralLength is positive here, whereas Compute stored it
                        // negated.
                        if (calculation.superCurveInfo.m_bUseSpiralLength && calculation.superCurveInfo.m_dEndSpiralLen > 0)
                        {
                            AddUpdateGlobalVariable("SpiralExists", "true");
                            AddUpdateGlobalVariable("SpiralLength", Convert.ToString(calculation.superCurveInfo.m_dEndSpiralLen, System.Globalization.CultureInfo.InvariantCulture));

                        }
                        else
                        {
                            AddUpdateGlobalVariable("SpiralExists", "false");
                            AddUpdateGlobalVariable("SpiralLength", "0.0");

                        }
                        if (calculation.pEndNormalCrown != null)
                        {
                            standardTransitionList.Add(calculation.pEndNormalCrown);
                            // Exit stations are given negated, both as globals and in the list, so
                            // the exit list is also ascending: 2100, 2075, 2050 and 2000 become
                            // -2100, -2075, -2050 and -2000.
                            AddUpdateGlobalVariable("RunoutStation", Convert.ToString(-calculation.pEndNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pEndZeroSlope != null)
                        {
                            standardTransitionList.Add(calculation.pEndZeroSlope);
                            AddUpdateGlobalVariable("RunoffStation", Convert.ToString(-calculation.pEndZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pEndReverseCrown != null)
                        {
                            standardTransitionList.Add(calculation.pEndReverseCrown);
                            AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(-calculation.pEndReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(-calculation.pEndFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                        standardTransitionList.Add(calculation.pEndFullSuper);

                        AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(-calculation.superCurveInfo.m_generalInfo.m_dStopStn, System.Globalization.CultureInfo.InvariantCulture));
                        AddUpdateGlobalVariable("StartOfArc", Convert.ToString(-calculation.superCurveInfo.m_generalInfo.m_dStopCirStns[calculation.superCurveInfo.m_generalInfo.m_nArcs - 1], System.Globalization.CultureInfo.InvariantCulture));

                        AddUpdateGlobalVariable("ComputedTransitionLength", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dLaneStopTableLength, System.Globalization.CultureInfo.InvariantCulture));


                        // Signs are flipped on the shared point objects before evaluation and
                        // flipped back after it, so a station the evaluator changes to -2110 ends
                        // up as 2110.
                        for (int i = 0; i < standardTransitionList.Count; i++)
                        {
                            standardTransitionList[i].Station = -standardTransitionList[i].Station;
                        }
                        // The true argument marks this as the exit-end evaluation; the entry call
                        // above passed false.
                        CustomKeyStations.EvaluateStandardStations(standardTransitionList, m_logWriter, true);
                        for (int i = 0; i < standardTransitionList.Count; i++)
                        {
                            standardTransitionList[i].Station = -standardTransitionList[i].Station;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For each superelevated curve set, sets the entry and then the exit globals and asks
        /// CustomKeyStations to add custom points to a list that starts with the standard points.
        /// Only added points whose type is UndefinedType are kept in customStations, which
        /// CreateSuperelevationTransitions adds later. The standard points carry defined types, so
        /// they are not kept twice.
        /// </summary>
        private void AddCustomKeyStations(List<OutsideLaneCurveSet> outsideLaneResults)
        {
            if (CustomKeyStations != null && CustomKeyStations.CustomStationsInCustomList())
            {
                // The CustomKeyStations element is added under whatever element the earlier steps
                // left current.
                XmlElement customKeyStationLoggerElement = m_logWriter.AddElementToCurrentElement("CustomKeyStations");
                m_logWriter.CurrentElement = customKeyStationLoggerElement;
                m_logWriter.AddAttributeToCurrent("criteriaEquation", CustomKeyStations.Criteria);
                XmlElement curveSetsLoggerElement = m_logWriter.AddElementToCurrentElement("CurveSets");
                int curveSetId = 0;
                foreach (OutsideLaneCurveSet calculation in outsideLaneResults)
                {
                    curveSetId++;

                    if (!IsNormalCrownOrZeroCrossSlope(calculation.superCurveInfo.m_generalInfo.m_dMaxSuperRates[0]))
                    {
                        XmlElement curveSetLoggerElement = m_logWriter.AddElementToElement(curveSetsLoggerElement, "CurveSet");
                        // The id counts every result, including curve sets skipped here for having
                        // no superelevation.
                        m_logWriter.AddAttributeToElement(curveSetLoggerElement, "id", curveSetId);

                        XmlElement startOfCurve = m_logWriter.AddElementToElement(curveSetLoggerElement, "StartOfCurve");
                        m_logWriter.CurrentElement = startOfCurve;
                        if (calculation.superCurveInfo.m_bUseSpiralLength && calculation.superCurveInfo.m_dBeginSpiralLen > 0)
                        {
                            AddUpdateGlobalVariable("SpiralExists", "true");
                            AddUpdateGlobalVariable("SpiralLength", Convert.ToString(calculation.superCurveInfo.m_dBeginSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                            m_logWriter.AddAttributeToCurrent("spiralExists", true);
                            m_logWriter.AddAttributeToCurrent("spiralLength", calculation.superCurveInfo.m_dBeginSpiralLen);

                        }
                        else
                        {
                            AddUpdateGlobalVariable("SpiralExists", "false");
                            AddUpdateGlobalVariable("SpiralLength", "0.0");
                            m_logWriter.AddAttributeToCurrent("spiralExists", false);

                        }
                        // The entry length is logged positive and the exit length negated below.
                        // Exit stations are passed with their real sign, unlike in
                        // CustomizeStandardStations.
                        m_logWriter.AddAttributeToCurrent("computedTransitionLength", calculation.dInRunOffLength);
                        List<TransitionDataHolder> standardTransitionList = new List<TransitionDataHolder>();
                        if (calculation.pNormalCrown != null)
                        {
                            standardTransitionList.Add(calculation.pNormalCrown);
                            AddUpdateGlobalVariable("RunoutStation", Convert.ToString(calculation.pNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }

                        if (calculation.pZeroSlope != null)
                        {
                            standardTransitionList.Add(calculation.pZeroSlope);
                            AddUpdateGlobalVariable("RunoffStation", Convert.ToString(calculation.pZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pReverseCrown != null)
                        {
                            standardTransitionList.Add(calculation.pReverseCrown);
                            AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(calculation.pReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }

                        AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(calculation.pFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                        standardTransitionList.Add(calculation.pFullSuper);

                       
                        AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStartStn, System.Globalization.CultureInfo.InvariantCulture));
                      
                        AddUpdateGlobalVariable("StartOfArc", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStartCirStns[0], System.Globalization.CultureInfo.InvariantCulture));

                        AddUpdateGlobalVariable("ComputedTransitionLength", Convert.ToString(calculation.dInRunOffLength, System.Globalization.CultureInfo.InvariantCulture));
                        
                        CustomKeyStations.AddCustomStations(standardTransitionList, m_logWriter);
                        // The list is replaced for each curve set; entry points are collected here
                        // and exit points are appended below.
                        calculation.customStations = new List<TransitionDataHolder>();
                        foreach (TransitionDataHolder h in standardTransitionList)
                        {
                            if (h.SuperType == RDSuperPointType.UndefinedType)
                            {
                                calculation.customStations.Add(h);
                            }
                        }
                        XmlElement endOfCurve = m_logWriter.AddElementToElement(curveSetLoggerElement, "EndOfCurve");
                        m_logWriter.CurrentElement = endOfCurve;
                        if (calculation.superCurveInfo.m_bUseSpiralLength && calculation.superCurveInfo.m_dEndSpiralLen > 0)
                        {
                            AddUpdateGlobalVariable("SpiralExists", "true");
                            AddUpdateGlobalVariable("SpiralLength", Convert.ToString(calculation.superCurveInfo.m_dEndSpiralLen, System.Globalization.CultureInfo.InvariantCulture));

                        }
                        else
                        {
                            AddUpdateGlobalVariable("SpiralExists", "false");
                            AddUpdateGlobalVariable("SpiralLength", "0.0");

                        }
                        m_logWriter.AddAttributeToCurrent("computedTransitionLength", -calculation.dOutRunOffLength);
                        standardTransitionList.Clear();
                        if (calculation.pEndNormalCrown != null)
                        {
                            standardTransitionList.Add(calculation.pEndNormalCrown);
                            AddUpdateGlobalVariable("RunoutStation", Convert.ToString(calculation.pEndNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pEndZeroSlope != null)
                        {
                            standardTransitionList.Add(calculation.pEndZeroSlope);
                            AddUpdateGlobalVariable("RunoffStation", Convert.ToString(calculation.pEndZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        if (calculation.pEndReverseCrown != null)
                        {
                            standardTransitionList.Add(calculation.pEndReverseCrown);
                            AddUpdateGlobalVariable("ReverseCrownStation", Convert.ToString(calculation.pEndReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                        }
                        AddUpdateGlobalVariable("FullSuperStation", Convert.ToString(calculation.pEndFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                        standardTransitionList.Add(calculation.pEndFullSuper);

                        AddUpdateGlobalVariable("StartOfSpiral", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStopStn, System.Globalization.CultureInfo.InvariantCulture));
                        AddUpdateGlobalVariable("StartOfArc", Convert.ToString(calculation.superCurveInfo.m_generalInfo.m_dStopCirStns[calculation.superCurveInfo.m_generalInfo.m_nArcs - 1], System.Globalization.CultureInfo.InvariantCulture));

                        AddUpdateGlobalVariable("ComputedTransitionLength", Convert.ToString(-calculation.dOutRunOffLength, System.Globalization.CultureInfo.InvariantCulture));

                        CustomKeyStations.AddCustomStations(standardTransitionList, m_logWriter);
                        foreach (TransitionDataHolder h in standardTransitionList)
                        {
                            if (h.SuperType == RDSuperPointType.UndefinedType)
                            {
                                calculation.customStations.Add(h);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For each pair of consecutive curve sets, measures the gap from the first curve's exit
        /// normal crown to the second curve's entry normal crown. Pairs turning in opposite
        /// directions use the reverse-curve options; the rest use the curve-curve options. Among
        /// the options whose MinimumTransitionGap exceeds the gap, the smallest is used: with
        /// options 50 and 100, a gap of 30 picks 50, a gap of 70 picks 100, and a gap of 120 leaves
        /// the pair unchanged.
        /// </summary>
        private void AdjustTransitionsForOverlaps(TransitionOverlapOptions options, List<OutsideLaneCurveSet> outsideLaneResults)
        {
            for (int i = 1; i < outsideLaneResults.Count; i++)
            {
                OutsideLaneCurveSet firstCurve = outsideLaneResults[i - 1];
                OutsideLaneCurveSet secondCurve = outsideLaneResults[i];
                double firstStartArc = firstCurve.superCurveInfo.m_generalInfo.m_dStartCirStns[0];
                double firstStopArc = firstCurve.superCurveInfo.m_generalInfo.m_dStopCirStns[firstCurve.superCurveInfo.m_generalInfo.m_nArcs - 1];
                double secondStartArc = secondCurve.superCurveInfo.m_generalInfo.m_dStartCirStns[0];
                double secondStopArc = secondCurve.superCurveInfo.m_generalInfo.m_dStopCirStns[secondCurve.superCurveInfo.m_generalInfo.m_nArcs - 1];
                // A negative gap means the second curve's transition starts before the first one's
                // has ended.
                double dNormalCrownGap = secondCurve.pNormalCrown.Station - firstCurve.pEndNormalCrown.Station;
                // The arc gap is only logged; the option choice uses the normal-crown gap.
                double dArcGap = secondStartArc - firstStopArc;

                // Different direction signs mean a reverse curve.
                if (firstCurve.superCurveInfo.m_generalInfo.m_leftOrRight != secondCurve.superCurveInfo.m_generalInfo.m_leftOrRight)
                {
                    //Reverse curve
                    bool actionFound = false;
                    CurveAdjustmentOption actionToTake = new CurveAdjustmentOption();
                    foreach (CurveAdjustmentOption option in options.ReverseCurveAdjustments)
                    {
                        if (option.MinimumTransitionGap > dNormalCrownGap)
                        {
                            if (actionFound)
                            {
                                // A tie keeps the option found first.
                                if (actionToTake.MinimumTransitionGap > option.MinimumTransitionGap)
                                {
                                    actionToTake = option;
                                }
                            }
                            else
                            {
                                actionFound = true;
                                actionToTake = option;
                            }
                        }
                    }
                    if (actionFound)
                    {
                        XmlElement overlapAdjustmentLoggerElement = m_logWriter.AddElementToCurrentElement("OverlapAdjustment");
                        XmlElement firstCurveAdjustmentLoggerElement = m_logWriter.AddElementToElement(overlapAdjustmentLoggerElement, "FirstCurveAdjustments");
                        XmlElement secondCurveAdjustmentLoggerElement = m_logWriter.AddElementToElement(overlapAdjustmentLoggerElement, "SecondCurveAdjustments");
                        // The curve ids are the 1-based positions of the pair in
                        // outsideLaneResults.
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "firstCurveID", i);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "secondCurveID", i + 1);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "normalCrownGap", dNormalCrownGap);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "arcGap", dArcGap);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "minimumTransitionGap", actionToTake.MinimumTransitionGap);


                        // Custom adjustment: global variables describing both curves are stored
                        // and logged under a GlobalVariables child, then each adjusted-station
                        // equation is evaluated with a fresh parser.
                        if (actionToTake.AdjustmentType == "Custom")
                        {
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Reverse Curve - Custom");
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "customDescription", actionToTake.Description);
                            EquationParser parser = new EquationParser();
                            parser.ResetVariables();

                            XmlElement globalVariablesElement = m_logWriter.AddElementToElement(overlapAdjustmentLoggerElement, "GlobalVariables");
                            XmlElement saveCurrentElement = m_logWriter.CurrentElement;
                            m_logWriter.CurrentElement = globalVariablesElement;


                            // InitialCrossSlope here is the first curve's flipped normal slope.
                            // The MaxE values are unflipped SuperCurveInfo rates: the last arc of
                            // the first curve and the first arc of the second.
                            AddUpdateGlobalVariable("InitialCrossSlope", Convert.ToString(firstCurve.dNormalCrown, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve1MaxE", Convert.ToString(firstCurve.superCurveInfo.m_generalInfo.m_dMaxSuperRates[firstCurve.superCurveInfo.m_generalInfo.m_nArcs - 1], System.Globalization.CultureInfo.InvariantCulture));

                            AddUpdateGlobalVariable("Curve1StartOfArc", Convert.ToString(firstStartArc, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve1EndOfArc", Convert.ToString(firstStopArc, System.Globalization.CultureInfo.InvariantCulture));
                            // A missing spiral or missing point is stored as the text False, so
                            // equations can test for it.
                            if (firstCurve.superCurveInfo.m_dEndSpiralLen == 0)
                            {
                                AddUpdateGlobalVariable("Curve1EndOfSpiral", "False");
                            }
                            else
                            {
                                // The exit spiral ends at the first curve's last arc stop plus its
                                // exit spiral length.
                                AddUpdateGlobalVariable("Curve1EndOfSpiral", Convert.ToString(firstStopArc + firstCurve.superCurveInfo.m_dEndSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            AddUpdateGlobalVariable("Curve1FullSuperStation", Convert.ToString(firstCurve.pEndFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                            if (firstCurve.pEndReverseCrown != null)
                            {
                                AddUpdateGlobalVariable("Curve1ReverseCrownStation", Convert.ToString(firstCurve.pEndReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve1ReverseCrownStation", "False");
                            }
                            if (firstCurve.pEndZeroSlope != null)
                            {
                                AddUpdateGlobalVariable("Curve1ZeroCrossSlopeStation", Convert.ToString(firstCurve.pEndZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve1ZeroCrossSlopeStation", "False");
                            }
                            AddUpdateGlobalVariable("Curve1NormalCrownStation", Convert.ToString(firstCurve.pEndNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve2MaxE", Convert.ToString(secondCurve.superCurveInfo.m_generalInfo.m_dMaxSuperRates[0], System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve2StartOfArc", Convert.ToString(secondStartArc, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve2EndOfArc", Convert.ToString(secondStopArc, System.Globalization.CultureInfo.InvariantCulture));
                            if (secondCurve.superCurveInfo.m_dBeginSpiralLen == 0)
                            {
                                AddUpdateGlobalVariable("Curve2StartOfSpiral", "False");
                            }
                            else
                            {
                                // The entry spiral starts at the second curve's first arc start
                                // minus its entry spiral length.
                                AddUpdateGlobalVariable("Curve2StartOfSpiral", Convert.ToString(secondStartArc - secondCurve.superCurveInfo.m_dBeginSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            AddUpdateGlobalVariable("Curve2FullSuperStation", Convert.ToString(secondCurve.pFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                            if (secondCurve.pReverseCrown != null)
                            {
                                AddUpdateGlobalVariable("Curve2ReverseCrownStation", Convert.ToString(secondCurve.pReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve2ReverseCrownStation", "False");
                            }
                            if (secondCurve.pZeroSlope != null)
                            {
                                AddUpdateGlobalVariable("Curve2ZeroCrossSlopeStation", Convert.ToString(secondCurve.pZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve2ZeroCrossSlopeStation", "False");
                            }

                            AddUpdateGlobalVariable("Curve2NormalCrownStation", Convert.ToString(secondCurve.pNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            try
                            {
                                // Loaded only after all the globals above are stored, so the
                                // equations see this pair's values along with the custom
                                // variables.
                                parser.AddConstants(GlobalVariables);
                                parser.AddVariables(actionToTake.CustomVariables);
                                foreach (AdjustedOverlapStation adjusted in actionToTake.AdjustedOverlapStations)
                                {

                                    string equationResult = parser.Parse(adjusted.Equation, m_logWriter);
                                    // Each result is logged as an AdjustedXStation variable
                                    // together with its equation.
                                    XmlElement customVariableElement = m_logWriter.AddElementToCurrentElement("Variable");
                                    m_logWriter.AddAttributeToElement(customVariableElement, "name", "Adjusted" + adjusted.AdjustedStationType + "Station");
                                    m_logWriter.AddAttributeToElement(customVariableElement, "equation", adjusted.Equation);
                                    m_logWriter.AddAttributeToElement(customVariableElement, "value", equationResult);


                                    bool equationEvaluationFails = false;
                                    double evaluatedDouble = 0.0;
                                    bool customizedStationIsRuntime = false;
                                    // A result of exactly "False", which is the text a false
                                    // boolean gives, removes the point. A number moves the point
                                    // and marks it Custom. Any other text, "True" for example,
                                    // changes nothing.
                                    if (equationResult == "False")
                                    {
                                        customizedStationIsRuntime = true;
                                        equationEvaluationFails = false;
                                    }
                                    else
                                    {
                                        equationEvaluationFails = !Double.TryParse(equationResult, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out evaluatedDouble);
                                        customizedStationIsRuntime = false;
                                    }
                                    if (customizedStationIsRuntime || equationEvaluationFails == false)
                                    {

                                        // Station type names outside the eight cases are ignored,
                                        // as are points that are already null. Curve1 names act on
                                        // the first curve's exit points, Curve2 names on the
                                        // second curve's entry points.
                                        switch (adjusted.AdjustedStationType)
                                        {
                                            case "Curve1FullSuper":
                                                if (firstCurve.pEndFullSuper != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndFullSuper.Station = evaluatedDouble;
                                                        firstCurve.pEndFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndFullSuper = null;
                                                    }
                                                }
                                                break;
                                            case "Curve1ReverseCrown":
                                                if (firstCurve.pEndReverseCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndReverseCrown.Station = evaluatedDouble;
                                                        firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndReverseCrown = null;
                                                    }
                                                }
                                                break;

                                            case "Curve1ZeroCrossSlope":
                                                if (firstCurve.pEndZeroSlope != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndZeroSlope.Station = evaluatedDouble;
                                                        firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndZeroSlope = null;
                                                    }
                                                }
                                                break;
                                            case "Curve1NormalCrown":
                                                if (firstCurve.pEndNormalCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndNormalCrown.Station = evaluatedDouble;
                                                        firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndNormalCrown = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2FullSuper":
                                                if (secondCurve.pFullSuper != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pFullSuper.Station = evaluatedDouble;
                                                        secondCurve.pFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pFullSuper = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2ReverseCrown":
                                                if (secondCurve.pReverseCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pReverseCrown.Station = evaluatedDouble;
                                                        secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pReverseCrown = null;
                                                    }
                                                }
                                                break;

                                            case "Curve2ZeroCrossSlope":
                                                if (secondCurve.pZeroSlope != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pZeroSlope.Station = evaluatedDouble;
                                                        secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pZeroSlope = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2NormalCrown":
                                                if (secondCurve.pNormalCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pNormalCrown.Station = evaluatedDouble;
                                                        secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pNormalCrown = null;
                                                    }
                                                }
                                                break;
                                        }
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                // An exception stops the remaining equations of this option; the
                                // changes already made stay.
                                m_logWriter.AddErrorElement("AdjustTransitionsForOverlaps - Custom", exc.Message);
                            }

                            // Restores the element that was current before the GlobalVariables
                            // child was selected.
                            m_logWriter.CurrentElement = saveCurrentElement;
                        }
                        else if (actionToTake.AdjustmentType == "PlanarTransition" && firstCurve.pEndFullSuper != null && secondCurve.pFullSuper != null)
                        {
                            // A planar transition needs both full super points. The new crossing
                            // is where the straight line between them reaches zero slope: first +
                            // distance × |e1| / (|e1| + |e2|). With 2000 at 0.06 and 2200 at
                            // -0.04, that is 2000 + 200 × 0.6 = 2120, and both curves' zero-slope
                            // points move there.
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Reverse Curve - Planar Tranisition");
                            double newRunoutStation = firstCurve.pEndFullSuper.Station + (secondCurve.pFullSuper.Station - firstCurve.pEndFullSuper.Station) *
                                Math.Abs(firstCurve.pEndFullSuper.ERate) / (Math.Abs(firstCurve.pEndFullSuper.ERate) + Math.Abs(secondCurve.pFullSuper.ERate));
                            if (firstCurve.pEndZeroSlope != null)
                            {
                                firstCurve.pEndZeroSlope.Station = newRunoutStation;
                                firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                            }
                            if (firstCurve.pEndReverseCrown != null)
                            {
                                // The first curve's reverse crown moves onto the same line, new −
                                // (new − full) × eRC / e1; with slope 0.02 that is 2120 − 120 ×
                                // 0.333 = 2080. It is moved before the normal crown, which is
                                // placed relative to it.
                                firstCurve.pEndReverseCrown.Station = newRunoutStation - (((newRunoutStation - firstCurve.pEndFullSuper.Station) * firstCurve.pEndReverseCrown.ERate) / firstCurve.pEndFullSuper.ERate);
                                firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                            }
                            if (firstCurve.pEndNormalCrown != null)
                            {
                                // When the first curve has a reverse crown and its full rate is
                                // steeper than the second curve's normal slope, its normal crown
                                // mirrors the reverse crown about the crossing, less 0.002: 2120 +
                                // 40 − 0.002 = 2159.998. Otherwise the normal crown is placed on
                                // the line using its own normal slope, again less 0.002.
                                if (firstCurve.pEndReverseCrown != null && (Math.Abs(firstCurve.pEndFullSuper.ERate) > Math.Abs(secondCurve.pNormalCrown.ERate)))
                                {
                                    firstCurve.pEndNormalCrown.Station = newRunoutStation + (newRunoutStation - firstCurve.pEndReverseCrown.Station) - .002;
                                    firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                                }
                                else if (firstCurve.pEndFullSuper != null)
                                {
                                    firstCurve.pEndNormalCrown.Station = newRunoutStation + ((newRunoutStation - firstCurve.pEndFullSuper.Station) * -firstCurve.pEndNormalCrown.ERate / firstCurve.pEndFullSuper.ERate) - .002;
                                    firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                                }
                                else
                                {
                                    firstCurve.pEndNormalCrown = null;
                                }
                            }
                            if (secondCurve.pZeroSlope != null)
                            {
                                secondCurve.pZeroSlope.Station = newRunoutStation;
                                secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                            }
                            if (secondCurve.pReverseCrown != null)
                            {
                                // The second curve's reverse crown goes on the same line, new +
                                // (full − new) × eRC / e2. With full 2200, slope -0.02 and e2
                                // -0.04, that is 2120 + 80 × 0.5 = 2160.
                                secondCurve.pReverseCrown.Station = newRunoutStation + ((secondCurve.pFullSuper.Station - newRunoutStation) * secondCurve.pReverseCrown.ERate / secondCurve.pFullSuper.ERate);
                                secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                            }
                            if (secondCurve.pNormalCrown != null)
                            {
                                // The second curve's normal crown follows the mirror rule, with an
                                // offset of +0.002. The mirrored placement applies when it has a
                                // reverse crown and either the first curve has no normal crown or
                                // its own full rate is steeper than the first curve's normal
                                // slope.
                                if (secondCurve.pReverseCrown != null && (firstCurve.pEndNormalCrown == null || Math.Abs(secondCurve.pFullSuper.ERate) > Math.Abs(firstCurve.pEndNormalCrown.ERate)))
                                {
                                    secondCurve.pNormalCrown.Station = newRunoutStation - (secondCurve.pReverseCrown.Station - newRunoutStation) + .002;
                                    secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                                }
                                else if (secondCurve.pFullSuper != null)
                                {
                                    secondCurve.pNormalCrown.Station = newRunoutStation - ((secondCurve.pFullSuper.Station - newRunoutStation) * -secondCurve.pNormalCrown.ERate / secondCurve.pFullSuper.ERate) + .002;
                                    secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Planar;
                                }
                                else
                                {
                                    secondCurve.pNormalCrown = null;
                                }
                            }
                        }
                        else
                        {
                            // Shorten and slide need a non-zero entry runoff on the second curve;
                            // otherwise only the station logging below runs.
                            if (secondCurve.dInRunOffLength != 0.0)
                            {
                                // The missing gap is split between the curves in proportion to
                                // their runoff lengths: the first takes (minimum − gap) × 0.5 ×
                                // out/in, and the second takes the rest. With a minimum of 100 and
                                // a gap of 60, runoffs of 80 and 80 move each curve by 20, while
                                // runoffs of 120 and 80 move the first by 30 and the second by 10.
                                double dScale = firstCurve.dOutRunOffLength / secondCurve.dInRunOffLength;
                                double minGapVertical = (actionToTake.MinimumTransitionGap - dNormalCrownGap) * .5 * dScale;
                                double minGapHorizontal = actionToTake.MinimumTransitionGap - dNormalCrownGap - minGapVertical;
                                if (actionToTake.AdjustmentType == "ShortenTransition")
                                {
                                    m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Reverse Curve - Shorten Transitions");
                                    if (firstCurve.pEndFullSuper != null && firstCurve.pEndNormalCrown != null)
                                    {
                                        // Shortening keeps full super fixed and moves each point
                                        // by its slope distance from full super times the runoff
                                        // change per unit slope. A share of 20 with e 0.06 and
                                        // normal -0.02 gives 20 / 0.08 = 250, so the zero slope
                                        // moves 15, a reverse crown at 0.02 moves 10 and the
                                        // normal crown moves 20, all toward full super.
                                        double dRunOffDelta = minGapVertical / (firstCurve.pEndFullSuper.ERate - firstCurve.pEndNormalCrown.ERate);

                                        if (firstCurve.pEndReverseCrown != null)
                                        {
                                            firstCurve.pEndReverseCrown.Station = firstCurve.pEndReverseCrown.Station - (dRunOffDelta * (firstCurve.pEndFullSuper.ERate - firstCurve.pEndReverseCrown.ERate));
                                            firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                        if (firstCurve.pEndZeroSlope != null)
                                        {
                                            firstCurve.pEndZeroSlope.Station = firstCurve.pEndZeroSlope.Station - dRunOffDelta * firstCurve.pEndFullSuper.ERate;
                                            firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                        if (firstCurve.pEndNormalCrown != null)
                                        {
                                            firstCurve.pEndNormalCrown.Station = firstCurve.pEndNormalCrown.Station - minGapVertical;
                                            firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                    }
                                    if (secondCurve.pFullSuper != null && secondCurve.pNormalCrown != null)
                                    {
                                        // The second curve is shortened the same way, with its
                                        // points moving forward toward its full super.
                                        double dRunOffDelta = minGapHorizontal / (secondCurve.pFullSuper.ERate - secondCurve.pNormalCrown.ERate);
                                        if (secondCurve.pNormalCrown != null)
                                        {
                                            secondCurve.pNormalCrown.Station = secondCurve.pNormalCrown.Station + minGapHorizontal;
                                            secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                        if (secondCurve.pZeroSlope != null)
                                        {
                                            secondCurve.pZeroSlope.Station = secondCurve.pZeroSlope.Station + dRunOffDelta * secondCurve.pFullSuper.ERate;
                                            secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                        if (secondCurve.pReverseCrown != null)
                                        {
                                            secondCurve.pReverseCrown.Station = secondCurve.pReverseCrown.Station + dRunOffDelta * (secondCurve.pFullSuper.ERate - secondCurve.pReverseCrown.ERate);
                                            secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                        }
                                    }
                                }
                                else if (actionToTake.AdjustmentType == "SlideTransition")
                                {
                                    // Sliding shifts all four points of each end by that curve's
                                    // share: the first curve's points back, the second's forward.
                                    m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Reverse Curve - Slide Transitions");
                                    if (firstCurve.pEndFullSuper != null)
                                    {
                                        firstCurve.pEndFullSuper.Station = firstCurve.pEndFullSuper.Station - minGapVertical;
                                        firstCurve.pEndFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (firstCurve.pEndReverseCrown != null)
                                    {
                                        firstCurve.pEndReverseCrown.Station = firstCurve.pEndReverseCrown.Station - minGapVertical;
                                        firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (firstCurve.pEndZeroSlope != null)
                                    {
                                        firstCurve.pEndZeroSlope.Station = firstCurve.pEndZeroSlope.Station - minGapVertical;
                                        firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (firstCurve.pEndNormalCrown != null)
                                    {
                                        firstCurve.pEndNormalCrown.Station = firstCurve.pEndNormalCrown.Station - minGapVertical;
                                        firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (secondCurve.pFullSuper != null)
                                    {
                                        secondCurve.pFullSuper.Station = secondCurve.pFullSuper.Station + minGapHorizontal;
                                        secondCurve.pFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (secondCurve.pReverseCrown != null)
                                    {
                                        secondCurve.pReverseCrown.Station = secondCurve.pReverseCrown.Station + minGapHorizontal;
                                        secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (secondCurve.pZeroSlope != null)
                                    {
                                        secondCurve.pZeroSlope.Station = secondCurve.pZeroSlope.Station + minGapHorizontal;
                                        secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                    if (secondCurve.pNormalCrown != null)
                                    {
                                        secondCurve.pNormalCrown.Station = secondCurve.pNormalCrown.Station + minGapHorizontal;
                                        secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                    }
                                }
                                // The logged amounts are the two shares, whether shortening or
                                // sliding was applied.
                                m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "adjustmentAmount", minGapVertical);
                                m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "adjustmentAmount", minGapHorizontal);

                            }
                        }

                        // The final position of each of the eight points is logged, or a Deleted
                        // flag when the point was removed.
                        if (firstCurve.pEndNormalCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndNormalCrownStation", firstCurve.pEndNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endNormalCrownDeleted", true);
                        }
                        if (firstCurve.pEndZeroSlope != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndZeroCrossSlopeStation", firstCurve.pEndZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endZeroCrossSlopeDeleted", true);
                        }
                        if (firstCurve.pEndReverseCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndReverseCrownStation", firstCurve.pEndReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endReverseCrownDeleted", true);
                        }
                        if (firstCurve.pEndFullSuper != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndFullSuperStation", firstCurve.pEndFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endFullSuperDeleted", true);
                        }
                        if (secondCurve.pNormalCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "NormalCrownStation", secondCurve.pNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "normalCrownDeleted", true);
                        }
                        if (secondCurve.pZeroSlope != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "ZeroCrossSlopeStation", secondCurve.pZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "zeroCrossSlopeDeleted", true);
                        }
                        if (secondCurve.pReverseCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "ReverseCrownStation", secondCurve.pReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "reverseCrownDeleted", true);
                        }
                        if (secondCurve.pFullSuper != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "FullSuperStation", secondCurve.pFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "fullSuperDeleted", true);
                        }

                    }
                } //end reverse curve
                else
                {
                    // Curve-curve pairs use the same option selection, drawn from
                    // CurveCurveAdjustments.
                    bool actionFound = false;
                    CurveAdjustmentOption actionToTake = new CurveAdjustmentOption();
                    foreach (CurveAdjustmentOption option in options.CurveCurveAdjustments)
                    {
                        if (option.MinimumTransitionGap > dNormalCrownGap)
                        {
                            if (actionFound)
                            {
                                if (actionToTake.MinimumTransitionGap > option.MinimumTransitionGap)
                                {
                                    actionToTake = option;
                                }
                            }
                            else
                            {
                                actionFound = true;
                                actionToTake = option;
                            }
                        }
                    }
                    if (actionFound)
                    {
                        XmlElement overlapAdjustmentLoggerElement = m_logWriter.AddElementToCurrentElement("OverlapAdjustment");
                        XmlElement firstCurveAdjustmentLoggerElement = m_logWriter.AddElementToElement(overlapAdjustmentLoggerElement, "FirstCurveAdjustments");
                        XmlElement secondCurveAdjustmentLoggerElement = m_logWriter.AddElementToElement(overlapAdjustmentLoggerElement, "SecondCurveAdjustments");
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "firstCurveID", i);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "secondCurveID", i + 1);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "normalCrownGap", dNormalCrownGap);
                        m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "arcGap", dArcGap);


                        // Custom curve-curve adjustment differs from the reverse-curve case: no
                        // GlobalVariables element is added, InitialCrossSlope and the MaxE values
                        // are not set, and no per-station result is logged. The globals are logged
                        // under the current element.
                        if (actionToTake.AdjustmentType == "Custom")
                        {
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Custom");
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "customDescription", actionToTake.Description);
                            EquationParser parser = new EquationParser();
                            parser.ResetVariables();


                            AddUpdateGlobalVariable("Curve1StartOfArc", Convert.ToString(firstStartArc, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve1EndOfArc", Convert.ToString(firstStopArc, System.Globalization.CultureInfo.InvariantCulture));
                            if (firstCurve.superCurveInfo.m_dEndSpiralLen == 0)
                            {
                                AddUpdateGlobalVariable("Curve1EndOfSpiral", "False");
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve1EndOfSpiral", Convert.ToString(firstStopArc + firstCurve.superCurveInfo.m_dEndSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            AddUpdateGlobalVariable("Curve1FullSuperStation", Convert.ToString(firstCurve.pEndFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                            if (firstCurve.pEndReverseCrown != null)
                            {
                                AddUpdateGlobalVariable("Curve1ReverseCrownStation", Convert.ToString(firstCurve.pEndReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve1ReverseCrownStation", "False");
                            }
                            if (firstCurve.pEndZeroSlope != null)
                            {
                                AddUpdateGlobalVariable("Curve1ZeroCrossSlopeStation", Convert.ToString(firstCurve.pEndZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve1ZeroCrossSlopeStation", "False");
                            }
                            AddUpdateGlobalVariable("Curve1NormalCrownStation", Convert.ToString(firstCurve.pEndNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve2StartOfArc", Convert.ToString(secondStartArc, System.Globalization.CultureInfo.InvariantCulture));
                            AddUpdateGlobalVariable("Curve2EndOfArc", Convert.ToString(secondStopArc, System.Globalization.CultureInfo.InvariantCulture));
                            if (secondCurve.superCurveInfo.m_dBeginSpiralLen == 0)
                            {
                                AddUpdateGlobalVariable("Curve2StartOfSpiral", "False");
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve2StartOfSpiral", Convert.ToString(secondStartArc - secondCurve.superCurveInfo.m_dBeginSpiralLen, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            AddUpdateGlobalVariable("Curve2FullSuperStation", Convert.ToString(secondCurve.pFullSuper.Station, System.Globalization.CultureInfo.InvariantCulture));
                            if (secondCurve.pReverseCrown != null)
                            {
                                AddUpdateGlobalVariable("Curve2ReverseCrownStation", Convert.ToString(secondCurve.pReverseCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve2ReverseCrownStation", "False");
                            }
                            if (secondCurve.pZeroSlope != null)
                            {
                                AddUpdateGlobalVariable("Curve2ZeroCrossSlopeStation", Convert.ToString(secondCurve.pZeroSlope.Station, System.Globalization.CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                AddUpdateGlobalVariable("Curve2ZeroCrossSlopeStation", "False");
                            }
                            AddUpdateGlobalVariable("Curve2NormalCrownStation", Convert.ToString(secondCurve.pNormalCrown.Station, System.Globalization.CultureInfo.InvariantCulture));
                            try
                            {
                                parser.AddConstants(GlobalVariables);
                                parser.AddVariables(actionToTake.CustomVariables);
                                foreach (AdjustedOverlapStation adjusted in actionToTake.AdjustedOverlapStations)
                                {
                                    // The results are read as in the reverse-curve case: "False"
                                    // removes a point, and a number moves it and marks it Custom.
                                    string equationResult = parser.Parse(adjusted.Equation, m_logWriter);
                                    bool equationEvaluationFails = false;
                                    double evaluatedDouble = 0.0;
                                    bool customizedStationIsRuntime = false;
                                    if (equationResult == "False")
                                    {
                                        customizedStationIsRuntime = true;
                                        equationEvaluationFails = false;
                                    }
                                    else
                                    {
                                        equationEvaluationFails = !Double.TryParse(equationResult, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out evaluatedDouble);
                                        customizedStationIsRuntime = false;
                                    }
                                    if (customizedStationIsRuntime || equationEvaluationFails == false)
                                    {
                                        switch (adjusted.AdjustedStationType)
                                        {
                                            case "Curve1FullSuper":
                                                if (firstCurve.pEndFullSuper != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndFullSuper.Station = evaluatedDouble;
                                                        firstCurve.pEndFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndFullSuper = null;
                                                    }
                                                }
                                                break;
                                            case "Curve1ReverseCrown":
                                                if (firstCurve.pEndReverseCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndReverseCrown.Station = evaluatedDouble;
                                                        firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndReverseCrown = null;
                                                    }
                                                }
                                                break;

                                            case "Curve1ZeroCrossSlope":
                                                if (firstCurve.pEndZeroSlope != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndZeroSlope.Station = evaluatedDouble;
                                                        firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndZeroSlope = null;
                                                    }
                                                }
                                                break;
                                            case "Curve1NormalCrown":
                                                if (firstCurve.pEndNormalCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        firstCurve.pEndNormalCrown.Station = evaluatedDouble;
                                                        firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        firstCurve.pEndNormalCrown = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2FullSuper":
                                                if (secondCurve.pFullSuper != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pFullSuper.Station = evaluatedDouble;
                                                        secondCurve.pFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pFullSuper = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2ReverseCrown":
                                                if (secondCurve.pReverseCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pReverseCrown.Station = evaluatedDouble;
                                                        secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pReverseCrown = null;
                                                    }
                                                }
                                                break;

                                            case "Curve2ZeroCrossSlope":
                                                if (secondCurve.pZeroSlope != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pZeroSlope.Station = evaluatedDouble;
                                                        secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pZeroSlope = null;
                                                    }
                                                }
                                                break;
                                            case "Curve2NormalCrown":
                                                if (secondCurve.pNormalCrown != null)
                                                {
                                                    if (equationEvaluationFails == false)
                                                    {
                                                        secondCurve.pNormalCrown.Station = evaluatedDouble;
                                                        secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Custom;
                                                    }
                                                    else if (customizedStationIsRuntime)
                                                    {
                                                        secondCurve.pNormalCrown = null;
                                                    }
                                                }
                                                break;
                                        }
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                m_logWriter.AddErrorElement("AdjustTransitionsForOverlaps", exc.Message);
                            }
                        }
                        else if (actionToTake.AdjustmentType == "PlanarTransition")
                        {
                            // Planar: every point between the two full supers is removed, so the
                            // first curve's exit full super is followed directly by the second
                            // curve's entry full super.
                            firstCurve.pEndReverseCrown = null;
                            firstCurve.pEndZeroSlope = null;
                            firstCurve.pEndNormalCrown = null;
                            secondCurve.pReverseCrown = null;
                            secondCurve.pZeroSlope = null;
                            secondCurve.pNormalCrown = null;
                            m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Planar Transition");
                        }
                        else if (actionToTake.AdjustmentType == "ReverseCrownTransition")
                        {
                            // Reverse crown transition: the zero-slope and normal-crown points are
                            // removed from both curves. The reverse crowns stay only if both exist
                            // and the second is not before the first; otherwise they are removed
                            // too, and the log reports the switch to planar.
                            firstCurve.pEndZeroSlope = null;
                            firstCurve.pEndNormalCrown = null;
                            secondCurve.pZeroSlope = null;
                            secondCurve.pNormalCrown = null;
                            if (firstCurve.pEndReverseCrown != null && secondCurve.pReverseCrown != null && secondCurve.pReverseCrown.Station >= firstCurve.pEndReverseCrown.Station)
                            {
                                m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Reverse Crown Transition");
                            }
                            else
                            {
                                m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Reverse Crown Transition - ERROR, switching to planar ");
                                firstCurve.pEndReverseCrown = null;
                                secondCurve.pReverseCrown = null;
                            }
                        }
                        else
                        {
                            // Same split as in the reverse-curve case, but without the check for a
                            // zero entry runoff.
                            double dScale = firstCurve.dOutRunOffLength / secondCurve.dInRunOffLength;
                            double minGapVertical = (actionToTake.MinimumTransitionGap - dNormalCrownGap) * .5 * dScale;
                            double minGapHorizontal = actionToTake.MinimumTransitionGap - dNormalCrownGap - minGapVertical;
                            if (actionToTake.AdjustmentType == "ShortenTransition")
                            {
                                m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Shorten Transitions");
                                // Same shortening rule as for reverse curves; here the normal
                                // crowns are moved without a null test.
                                double dRunOffDelta = minGapVertical / (firstCurve.pEndFullSuper.ERate - firstCurve.pEndNormalCrown.ERate);

                                if (firstCurve.pEndReverseCrown != null)
                                {
                                    firstCurve.pEndReverseCrown.Station = firstCurve.pEndReverseCrown.Station - dRunOffDelta * (firstCurve.pEndFullSuper.ERate - firstCurve.pEndReverseCrown.ERate);
                                    firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                }
                                if (firstCurve.pEndZeroSlope != null)
                                {
                                    firstCurve.pEndZeroSlope.Station = firstCurve.pEndZeroSlope.Station - dRunOffDelta * firstCurve.pEndFullSuper.ERate;
                                    firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                }
                                firstCurve.pEndNormalCrown.Station = firstCurve.pEndNormalCrown.Station - minGapVertical;
                                firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;

                                dRunOffDelta = minGapHorizontal / (secondCurve.pFullSuper.ERate - secondCurve.pNormalCrown.ERate);
                                secondCurve.pNormalCrown.Station = secondCurve.pNormalCrown.Station + minGapHorizontal;
                                secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                if (secondCurve.pZeroSlope != null)
                                {
                                    secondCurve.pZeroSlope.Station = secondCurve.pZeroSlope.Station + dRunOffDelta * secondCurve.pFullSuper.ERate;
                                    secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                }
                                if (secondCurve.pReverseCrown != null)
                                {
                                    secondCurve.pReverseCrown.Station = secondCurve.pReverseCrown.Station + dRunOffDelta * (secondCurve.pFullSuper.ERate - secondCurve.pReverseCrown.ERate);
                                    secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Shorten;
                                }
                            }
                            else if (actionToTake.AdjustmentType == "SlideTransition")
                            {
                                // Same sliding rule as for reverse curves; full super and normal
                                // crown are moved without a null test.
                                m_logWriter.AddAttributeToElement(overlapAdjustmentLoggerElement, "adjustmentType", "Curve Curve - Slide Transitions");
                                firstCurve.pEndFullSuper.Station = firstCurve.pEndFullSuper.Station - minGapVertical;
                                firstCurve.pEndFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                if (firstCurve.pEndReverseCrown != null)
                                {
                                    firstCurve.pEndReverseCrown.Station = firstCurve.pEndReverseCrown.Station - minGapVertical;
                                    firstCurve.pEndReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                }
                                if (firstCurve.pEndZeroSlope != null)
                                {
                                    firstCurve.pEndZeroSlope.Station = firstCurve.pEndZeroSlope.Station - minGapVertical;
                                    firstCurve.pEndZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                }
                                firstCurve.pEndNormalCrown.Station = firstCurve.pEndNormalCrown.Station - minGapVertical;
                                firstCurve.pEndNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                secondCurve.pFullSuper.Station = secondCurve.pFullSuper.Station + minGapHorizontal;
                                secondCurve.pFullSuper.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                if (secondCurve.pReverseCrown != null)
                                {
                                    secondCurve.pReverseCrown.Station = secondCurve.pReverseCrown.Station + minGapHorizontal;
                                    secondCurve.pReverseCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                }
                                if (secondCurve.pZeroSlope != null)
                                {
                                    secondCurve.pZeroSlope.Station = secondCurve.pZeroSlope.Station + minGapHorizontal;
                                    secondCurve.pZeroSlope.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                                }
                                secondCurve.pNormalCrown.Station = secondCurve.pNormalCrown.Station + minGapHorizontal;
                                secondCurve.pNormalCrown.OverlapAdjustmentType = SuperElevationOverlapAdjustmentType.Slide;
                            }


                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "adjustmentAmount", minGapVertical);

                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "adjustmentAmount", minGapHorizontal);


                        }
                        // Logs the final positions or Deleted flags for the eight points, as in
                        // the reverse-curve case.
                        if (firstCurve.pEndNormalCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndNormalCrownStation", firstCurve.pEndNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endNormalCrownDeleted", true);
                        }
                        if (firstCurve.pEndZeroSlope != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndZeroCrossSlopeStation", firstCurve.pEndZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endZeroCrossSlopeDeleted", true);
                        }
                        if (firstCurve.pEndReverseCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndReverseCrownStation", firstCurve.pEndReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endReverseCrownDeleted", true);
                        }
                        if (firstCurve.pEndFullSuper != null)
                        {
                            m_logWriter.AddStationElementToElement(firstCurveAdjustmentLoggerElement, "EndFullSuperStation", firstCurve.pEndFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(firstCurveAdjustmentLoggerElement, "endFullSuperDeleted", true);
                        }
                        if (secondCurve.pNormalCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "NormalCrownStation", secondCurve.pNormalCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "normalCrownDeleted", true);
                        }
                        if (secondCurve.pZeroSlope != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "ZeroCrossSlopeStation", secondCurve.pZeroSlope.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "zeroCrossSlopeDeleted", true);
                        }
                        if (secondCurve.pReverseCrown != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "ReverseCrownStation", secondCurve.pReverseCrown.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "reverseCrownDeleted", true);
                        }
                        if (secondCurve.pFullSuper != null)
                        {
                            m_logWriter.AddStationElementToElement(secondCurveAdjustmentLoggerElement, "FullSuperStation", secondCurve.pFullSuper.Station, Rule.BaseLinEnt2dRule.LinearElementReference as LinearEntity2dInPlan);
                        }
                        else
                        {
                            m_logWriter.AddAttributeToElement(secondCurveAdjustmentLoggerElement, "fullSuperDeleted", true);
                        }

                    }
                }
            }
        }



        /// <summary>
        /// Replaces the dictionary with a fixed value for every name in Enums.CKSGlobalVars and
        /// Enums.OverlapVars, so any equation that refers to those names finds a value. The values
        /// are invariant-format text, and SpiralExists holds boolean text.
        /// </summary>
        public void PopulateGlobalVariables()
        {
            m_globalVariables = new Dictionary<string, string>();
            m_globalVariables.Add("Radius", "500");
            m_globalVariables.Add("Speed", "50");
            m_globalVariables.Add("InitialCrossSlope", "-0.02");
            m_globalVariables.Add("NRotatedLanes", "1");
            m_globalVariables.Add("PivotType", "1");
            m_globalVariables.Add("WidthLane", "10");
            m_globalVariables.Add("MaxE", "0.07");
            m_globalVariables.Add("ComputedTransitionLength", "100");
            m_globalVariables.Add("SpiralExists", "false");//Boolean, if spiral exists: "true", if not: "false"
            m_globalVariables.Add("StartOfSpiral", "0");
            m_globalVariables.Add("SpiralLength", "0");
            m_globalVariables.Add("NCRadius", "5000");
            m_globalVariables.Add("StartOfArc", "100");
            m_globalVariables.Add("RunoutStation", "20");
            m_globalVariables.Add("RunoffStation", "0");
            m_globalVariables.Add("ReverseCrownStation", "40");
            m_globalVariables.Add("FullSuperStation", "100");
            m_globalVariables.Add("OutLength", "100");//Exit spiral length
            m_globalVariables.Add("OutFullSuper", "600");
            m_globalVariables.Add("OutRunoffStation", "680");
            m_globalVariables.Add("OutRunoutStation", "700");
            m_globalVariables.Add("InLength", "100");
            m_globalVariables.Add("InRunoutStation", "730");
            m_globalVariables.Add("InRunoffStation", "710");
            m_globalVariables.Add("InFullSuperStation", "810");
            //These variables are available for overlap adjustments
            m_globalVariables.Add("Curve1StartOfArc", "100");
            m_globalVariables.Add("Curve1EndOfArc", "600");
            m_globalVariables.Add("Curve1EndOfSpiral", "600");
            m_globalVariables.Add("Curve1FullSuperStation", "600");
            m_globalVariables.Add("Curve1ReverseCrownStation", "660");
            m_globalVariables.Add("Curve1ZeroCrossSlopeStation", "680");
            m_globalVariables.Add("Curve1NormalCrownStation", "700");
            m_globalVariables.Add("Curve1MaxE", "0.07");
            m_globalVariables.Add("Curve2StartOfArc", "810");
            m_globalVariables.Add("Curve2EndOfArc", "1310");
            m_globalVariables.Add("Curve2StartOfSpiral", "810");
            m_globalVariables.Add("Curve2FullSuperStation", "810");
            m_globalVariables.Add("Curve2ReverseCrownStation", "850");
            m_globalVariables.Add("Curve2ZeroCrossSlopeStation", "830");
            m_globalVariables.Add("Curve2NormalCrownStation", "810");
            m_globalVariables.Add("Curve2MaxE", "0.07");
        }

        private void AddCustomStations(List<TransitionDataHolder> standardTransitionList, double transitionLength)
        {

        }

        /// <summary>
        /// Writes to the remembered file name; returns false when none is set.
        /// </summary>
        public bool CreateXmlFile()
        {
            return CreateXmlFile(m_xmlFileName);
        }

        /// <summary>
        /// Builds a new document from the sections in memory and writes it to xmlFileName, which
        /// becomes the remembered name. The old document is replaced before writing starts, so it
        /// is gone even if writing fails. Returns false for an empty name or for any exception.
        /// </summary>
        public bool CreateXmlFile(string xmlFileName)
        {
            if (!String.IsNullOrEmpty(xmlFileName))
            {
                m_xmlDocument = new XmlDocument();
                try
                {
                    m_xmlFileName = xmlFileName;
                    // The root is created in the OpenRoads namespace, the same text as
                    // FormattingHelper.XmlNamespace; the logFile attribute is left empty.
                    XmlElement OpenRoadsSuperelevationElement = m_xmlDocument.CreateElement("OpenRoadsSuperelevation", "OpenRoads");
                    m_xmlDocument.AppendChild(OpenRoadsSuperelevationElement);
                    XmlAttribute logFileAttribute = m_xmlDocument.CreateAttribute("logFile");
                    OpenRoadsSuperelevationElement.Attributes.Append(logFileAttribute);
                   
                    // Sections are appended in a fixed order, and absent ones are left out.
                    if (m_units != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_units.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_creationByCorridorSettings != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_creationByCorridorSettings.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_runtimeVariables != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_runtimeVariables.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_maximumERateCalculations != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_maximumERateCalculations.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_transitionCalculations != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_transitionCalculations.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_transitionOptions != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_transitionOptions.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_runoutOptions != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_runoutOptions.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_customKeyStations != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_customKeyStations.CreateXmlElement(m_xmlDocument));
                    }
                    if (m_transitionOverlapOptions != null)
                    {
                        m_xmlDocument.DocumentElement.AppendChild(m_transitionOverlapOptions.CreateXmlElement(m_xmlDocument));
                    }

                    // Two-space indent, CRLF line ends and UTF-8 with a byte order mark;
                    // XmlWriter.Create replaces any existing file at the path.
                    XmlWriterSettings settings = new XmlWriterSettings();
                    settings.Indent = true;
                    settings.IndentChars = "  ";
                    settings.NewLineChars = "\r\n";
                    settings.Encoding = new UTF8Encoding(true);
                    XmlWriter writer = XmlWriter.Create(m_xmlFileName, settings);
                    m_xmlDocument.WriteTo(writer);
                    writer.Flush();
                    writer.Close();
                    return true;
                }
                catch
                {
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// These section properties return null when the file lacked that section.
        /// </summary>
        public Units Units
        {
            get { return m_units; }
        }

        public CreationByCorridorSettings CreationByCorridorSettings
        {
            get { return m_creationByCorridorSettings; }
        }

        public MaximumERateCalculations MaximumERateCalculations
        {
            get { return m_maximumERateCalculations; }
        }

        public TransitionCalculations TransitionCalculations
        {
            get { return m_transitionCalculations; }
        }

        public TransitionOptions TransitionOptions
        {
            get { return m_transitionOptions; }
        }

        public RunoutOptions RunoutOptions
        {
            get { return m_runoutOptions; }
        }

        public CustomKeyStations CustomKeyStations
        {
            get { return m_customKeyStations; }
        }

        public TransitionOverlapOptions TransitionOverlapOptions
        {
            get { return m_transitionOverlapOptions; }
        }

        public SuperElevationHelpers.LogFileWriter LogWriter
        {
            get
            {
                return m_logWriter;
            }
        }

        /// <summary>
        /// The Set methods replace a whole section. None of them re-applies runtime-variable
        /// overrides, so, for example, SetTransitionOptions discards any overrides applied at load.
        /// </summary>
        public void SetUnits(string lengthUnit, string crossSlopeRoundingValue, string stationRoundingValue)
        {
            m_units = new Units(lengthUnit, crossSlopeRoundingValue, stationRoundingValue);
        }

        public void SetCreationByCorridorSettings(string eSelection, string lSelection, string designSpeed, string pivotType)
        {
            m_creationByCorridorSettings = new CreationByCorridorSettings(eSelection, lSelection, designSpeed, pivotType);
        }

        /// <summary>
        /// Overrides carried by the new set are not applied to the options.
        /// </summary>
        public void SetRuntimeVariables(RuntimeVariables runtimeVariables)
        {
            m_runtimeVariables = runtimeVariables;
        }

        public void SetMaximumERateCalculations(List<RateTable> rateTables, List<RateEquation> rateEquations)
        {
            m_maximumERateCalculations = new MaximumERateCalculations(rateTables, rateEquations);
        }

        public void SetTransitionCalculations(List<TransitionTable> transitionTables, List<TransitionEquation> transitionEquations)
        {
            m_transitionCalculations = new TransitionCalculations(transitionTables, transitionEquations);
        }

        public void SetTransitionOptions(double percentTransitionOnTangent, bool interpolateTables, bool useSpiralLength, bool lengthsAreTotalTransition, string transitionType, double nonLinearCurveLength, bool startInsideLaneRotationWithOutside, double halfLaneWidth)
        {
            m_transitionOptions = new TransitionOptions(percentTransitionOnTangent, interpolateTables, useSpiralLength, lengthsAreTotalTransition, transitionType, nonLinearCurveLength, startInsideLaneRotationWithOutside, halfLaneWidth);
        }

        public void SetCustomKeyStations(List<Variable> variableList, List<CustomKeyStation> customKeyStations, string criteria, string description)
        {
            m_customKeyStations = new CustomKeyStations(criteria, description, variableList, customKeyStations);
        }

        /// <summary>
        /// When the section is absent, a new default object is returned but not stored, so changes
        /// made to it are not kept.
        /// </summary>
        public TransitionOverlapOptions GetTransitionOverlapOption()
        {
            if (m_transitionOverlapOptions != null)
            {
                return m_transitionOverlapOptions;
            }
            else
            {
                return new TransitionOverlapOptions();
            }
        }

        /// <summary>
        /// As with the overlap options, a default RunoutOptions returned here is not stored.
        /// </summary>
        public RunoutOptions GetRunoutOptions()
        {
            if (m_runoutOptions != null)
            {
                return m_runoutOptions;
            }
            else
            {
                return new RunoutOptions();
            }
        }

        /// <summary>
        /// With no custom key stations, Compute skips both customizing steps and CreateXmlFile
        /// leaves the section out.
        /// </summary>
        public void ClearCustomKeyStations()
        {
            m_customKeyStations = null;
        }
    }
}
