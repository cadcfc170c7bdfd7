/*
 * Models the tables and equations used to look up a maximum rate for a design speed and a radius.
 * MaximumERateCalculations owns a list of RateTable and a list of RateEquation objects. Each
 * RateTable holds DesignSpeedRateTable objects keyed by speed text, and each of those holds
 * RateEntry pairs of radius and rate text. A lookup goes through RateTable.ComputeRate, which
 * picks the table for a speed and calls DesignSpeedRateTable.ComputeRate to interpolate between
 * entries. RateEquation instead evaluates an equation with the variables of the shared
 * SuperelevationCalculator parent, and every class writes itself back through CreateXmlElement.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class MaximumERateCalculations
    {
        private List<RateTable> m_rateTables = new List<RateTable>();
        private List<RateEquation> m_rateEquations = new List<RateEquation>();
        private XmlElement m_xmlElement;
        /// <summary>
        /// Handed to each RateEquation so that its ComputeRate can reach the shared variables and
        /// the log writer.
        /// </summary>
        private SuperelevationCalculator m_parent;
        public MaximumERateCalculations(XmlElement xmlElement, SuperelevationCalculator parent)
        {
            m_parent = parent;
            m_xmlElement = xmlElement;
            // GetElementsByTagName searches all descendants, not only direct children, so
            // RateTable and RateEquation elements at any depth are collected in document order.
            foreach (XmlNode node in m_xmlElement.GetElementsByTagName("RateTable"))
            {
                XmlElement xmlElem = node as XmlElement;
                RateTable rtable = new RateTable(xmlElem);
                m_rateTables.Add(rtable);
            }
            foreach (XmlNode node in m_xmlElement.GetElementsByTagName("RateEquation"))
            {
                XmlElement xmlElem = node as XmlElement;
                RateEquation requation = new RateEquation(xmlElem, parent);
                m_rateEquations.Add(requation);
            }
        }
        /// <summary>
        /// Null arguments keep the empty lists. Non-null lists are stored by reference, not copied.
        /// </summary>
        public MaximumERateCalculations(List<RateTable> rateTables, List<RateEquation> rateEquations)
        {
            if (rateTables != null)
            {
                m_rateTables = rateTables;
            }
            if (rateEquations != null)
            {
                m_rateEquations = rateEquations;
            }
        }

        /// <summary>
        /// Tables are written before equations. The reader gathers each kind into its own list, so
        /// this order does not change what is read back.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement maxERateCalculations = doc.CreateElement("MaximumERateCalculations", "OpenRoads");
            foreach (RateTable rtable in m_rateTables)
            {
                maxERateCalculations.AppendChild(rtable.CreateXmlElement(doc));
            }
            foreach (RateEquation requation in m_rateEquations)
            {
                maxERateCalculations.AppendChild(requation.CreateXmlElement(doc));
            }
            return maxERateCalculations;
        }

        /// <summary>
        /// Returns the live list, so changes made through it alter what CreateXmlElement writes.
        /// </summary>
        public List<RateTable> RateTables
        {
            get
            {
                return m_rateTables;
            }
        }
        public List<RateEquation> RateEquations
        {
            get
            {
                return m_rateEquations;
            }
        }
    }

    /// <summary>
    /// A named rate table whose maximum rate is parsed from its name. When built through
    /// AddDesignSpeed or OverwriteDesignSpeedRateTable, it holds one DesignSpeedRateTable per
    /// speed. Sorting RateTable objects orders them by that maximum rate.
    /// </summary>
    public class RateTable : IComparable<RateTable>
    {
        private XmlElement m_xmlRateTable;
        private string m_name = "";
        private double m_maxERate = 0;
        private List<DesignSpeedRateTable> m_designSpeedRateTables = new List<DesignSpeedRateTable>();
        public RateTable(XmlElement xmlElement)
        {
            m_xmlRateTable = xmlElement;
            if (m_xmlRateTable != null)
            {
                m_name = m_xmlRateTable.GetAttribute("name");
                // The maximum rate is the last space-separated word before the first '%'. For the
                // name "Table 8%", the first split gives "Table 8", the second gives "Table" and
                // "8", and 8 is parsed with the invariant culture. If that word is not a number,
                // Double.Parse throws.
                string[] arr = m_name.Split('%');
                arr = arr[0].Split(' ');
                m_maxERate = Double.Parse(arr[arr.Length - 1], System.Globalization.CultureInfo.InvariantCulture);
                foreach (XmlNode node in m_xmlRateTable.GetElementsByTagName("DesignSpeedRateTable"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    DesignSpeedRateTable dTable = new DesignSpeedRateTable(xmlElem);
                    m_designSpeedRateTables.Add(dTable);
                }
            }
        }
        public RateTable(double newMaxRate, string tableName)
        {
            m_maxERate = newMaxRate;
            m_name = tableName;
        }
        public string Name 
        { 
            set
            {
                m_name = value;
            }
            get
            {
                return m_name;
            }
        }
        public double MaxERate
        { 
            get
            {
                return m_maxERate;
            }
        }
        public List<DesignSpeedRateTable> DesignSpeedRateTables
        {
            get
            {
                return m_designSpeedRateTables;
            }
        }
        /// <summary>
        /// If the speed is already present, the given table's entries are merged into the existing
        /// table and the given object is not kept. Otherwise the table is appended and the list is
        /// not sorted.
        /// </summary>
        public void AddDesignSpeed(DesignSpeedRateTable dSpeedTable)
        {
            foreach (DesignSpeedRateTable table in m_designSpeedRateTables)
            {
                if (table.Speed == dSpeedTable.Speed)
                {
                    table.Merge(dSpeedTable);
                    return;
                }
            }
            m_designSpeedRateTables.Add(dSpeedTable);
        }
        /// <summary>
        /// Unlike AddDesignSpeed, this replaces an existing table with the same speed in place,
        /// keeping its position. A new speed is appended and the list is re-sorted by
        /// DesignSpeedRateTable.CompareTo. That comparison parses each speed with Int32.Parse, so a
        /// speed that is not an integer makes the sort throw.
        /// </summary>
        public void OverwriteDesignSpeedRateTable(DesignSpeedRateTable dSpeedTable)
        {
            DesignSpeedRateTable oldTable = null;
            foreach (DesignSpeedRateTable table in m_designSpeedRateTables)
            {
                if (table.Speed == dSpeedTable.Speed)
                {
                    oldTable = table;
                    break;
                }
            }
            if (oldTable != null)
            {
                m_designSpeedRateTables[m_designSpeedRateTables.IndexOf(oldTable)] = dSpeedTable;
            }
            else
            {
                m_designSpeedRateTables.Add(dSpeedTable);
                m_designSpeedRateTables.Sort();
            }
        }
        /// <summary>
        /// Uses the first table whose speed text matches exactly, always with interpolation on. If
        /// no table matches, 0.0 is returned, and "60" does not match "60.0".
        /// </summary>
        public double ComputeRate(string speed, double radius)
        {
            double result = 0.0;
            foreach (DesignSpeedRateTable dtable in this.m_designSpeedRateTables)
            {
                if (speed == dtable.Speed)
                {
                    result = dtable.ComputeRate(radius, true);
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Compares by maximum rate only, so tables with different names but the same rate sort as
        /// equal.
        /// </summary>
        public int CompareTo(RateTable other)
        {
            return m_maxERate.CompareTo(other.m_maxERate);
        }

        /// <summary>
        /// The maximum rate is not written on its own; it is recovered from the name on reading.
        /// Renaming through Name therefore changes the rate that a reloaded table gets.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement rateTableElem = doc.CreateElement("RateTable", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("name");
            attribute.Value = m_name;
            rateTableElem.Attributes.Append(attribute);

            foreach (DesignSpeedRateTable dsRateTable in m_designSpeedRateTables)
            {
                rateTableElem.AppendChild(dsRateTable.CreateXmlElement(doc));
            }
            return rateTableElem;
        }
    }

    /// <summary>
    /// The rate entries for one design speed. ComputeRate assumes the entries run in descending
    /// radius order, but AddRate and the XML constructor keep entries in the order given.
    /// </summary>
    public class DesignSpeedRateTable : IComparable<DesignSpeedRateTable>
    {
        private XmlElement m_xmlDesignSpeedTable;
        private List<RateEntry> m_rateEntries = new List<RateEntry>();
        private string m_speed = "";
        public DesignSpeedRateTable(XmlElement xmlElement)
        {
            m_xmlDesignSpeedTable = xmlElement;
            if (m_xmlDesignSpeedTable != null)
            {
                m_speed = m_xmlDesignSpeedTable.GetAttribute("speed");
                foreach (XmlNode node in m_xmlDesignSpeedTable.GetElementsByTagName("RateEntry"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    RateEntry rateEntry = new RateEntry(xmlElem);
                    m_rateEntries.Add(rateEntry);
                }
            }
        }
        public DesignSpeedRateTable(string newSpeed)
        {
            m_speed = newSpeed;
        }

        public string Speed
        { 
            get
            {
                return m_speed;
            }
        }

        public List<RateEntry> RateEntries
        {
            get
            {
                return m_rateEntries;
            }
        }

        /// <summary>
        /// Appends without checking for duplicates or order. Merge is the path that skips rates
        /// already present and re-sorts.
        /// </summary>
        public void AddRate(double radius, string rate)
        {
            RateEntry rateEntry = new RateEntry(rate, radius);
            m_rateEntries.Add(rateEntry);
        }
        /// <summary>
        /// Walks the entries from the largest radius down. Each entry with a larger radius than the
        /// one asked for is remembered as the previous bracket. The first entry at or below the
        /// radius, or within distance tolerance of it, either returns its own rate or interpolates
        /// linearly toward the previous one. Example: entries (1000, "4.0") and (500, "6.0") with
        /// radius 750 give 6 - (6 - 4) * (750 - 500) / (1000 - 500) = 5.
        /// </summary>
        public double ComputeRate(double radius, bool bInterpolate)
        {
            double currRadius = 0.0;
            double currRate = 0.0;
            double prevRadius = -1.0;
            double prevRate = 0.0;
            string prevRateString = "";
            // The sign is ignored, so a radius of -750 is looked up as 750.
            if (radius < 0.0)
            {
                radius = -radius;
            }

            foreach (RateEntry rentry in m_rateEntries)
            {
                currRadius = rentry.Radius;
                string rateString = rentry.ERate;
                if (rateString == "NC" || rateString == "nc")
                {
                    currRate = -999;
                }
                else if (rateString == "RC" || rateString == "rc")
                {
                    currRate = 999;
                }
                else
                {
                    currRate = Convert.ToDouble(rateString, System.Globalization.CultureInfo.InvariantCulture);
                }

                if (currRadius > radius && !Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.DistancesNearEqual(currRadius, radius))
                {
                    prevRadius = currRadius;
                    prevRate = currRate;
                    prevRateString = rateString;
                }
                else
                {
                    // The entry's own rate is returned when interpolation is off, or when the
                    // first entry is already at or below the radius (prevRadius is still -1). It
                    // is also returned when either bracketing entry is NC or RC, so the markers
                    // are never blended with numeric rates.
                    if (!bInterpolate || prevRadius == -1.0 || rateString == "NC" || rateString == "RC" ||
                        prevRateString == "NC" || prevRateString == "RC" || rateString == "nc" || rateString == "rc" || prevRateString == "nc" || prevRateString == "rc")
                    {
                        return currRate;
                    }
                    else
                    {
                        return (currRate - (currRate - prevRate) * (radius - currRadius) / (prevRadius - currRadius));
                    }
                }
            }
            // Reached only when every entry has a larger radius than the one asked for, giving the
            // rate of the last, smallest-radius entry, or when there are no entries, giving 0.0.
            return currRate;
        }
        /// <summary>
        /// Returns the largest numeric rate. Leading entries whose text parses to 0 or fails to
        /// parse, such as NC and RC, are skipped until the first non-zero value. After that,
        /// unparseable text counts as 0. Entries "NC", "RC", "6.0", "8.0" give 8.0, and a table
        /// with no non-zero rate gives 0.0.
        /// </summary>
        public double GetMaxRate()
        {
            bool bFirst = true;
            double maxRate = 0.0;
            double currRate =  0.0;
            foreach (RateEntry entry in m_rateEntries)
            {
                if (bFirst)
                {
                    Double.TryParse(entry.ERate, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out maxRate);
                    if (maxRate != 0)
                    {
                        bFirst = false;
                    }
                    else
                    {
                        continue;
                    }
                }
                Double.TryParse(entry.ERate, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out currRate);
                if (currRate > maxRate)
                {
                    maxRate = currRate;
                }
            }
            return maxRate;
        }
        /// <summary>
        /// Does nothing when the speeds differ. New entries are copied in through AddRate. An entry
        /// is skipped when its rate text already exists, even if its radius differs.
        /// </summary>
        public void Merge(DesignSpeedRateTable table)
        {
            if (table.Speed != m_speed)
            {
                return;
            }
            else
            {
                foreach (RateEntry entry in table.RateEntries)
                {
                    if (!Contains(entry.ERate))
                    {
                        AddRate(entry.Radius, entry.ERate);
                    }
                }
                // The sort is by descending radius, the order ComputeRate expects.
                m_rateEntries.Sort((a, b) => b.Radius.CompareTo(a.Radius));
            }
        }
        /// <summary>
        /// Uses exact, case-sensitive text comparison, so "6" and "6.0" count as different rates.
        /// </summary>
        public bool Contains(string eRate)
        {
            foreach (RateEntry entry in m_rateEntries)
            {
                if (entry.ERate == eRate)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Both speeds must be integer text, or Int32.Parse throws.
        /// </summary>
        public int CompareTo(DesignSpeedRateTable other)
        {
            int thisSpeed = Int32.Parse(this.Speed);
            int otherSpeed = Int32.Parse(other.Speed);
            return thisSpeed.CompareTo(otherSpeed);
        }
        /// <summary>
        /// Entries are written in their current list order, whether or not that list has been
        /// sorted.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement designSpeedRateTableElem = doc.CreateElement("DesignSpeedRateTable", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("speed");
            attribute.Value = m_speed;
            designSpeedRateTableElem.Attributes.Append(attribute);

            foreach (RateEntry entry in m_rateEntries)
            {
                XmlElement rateEntryElem = entry.CreateXmlElement(doc);
                designSpeedRateTableElem.AppendChild(rateEntryElem);
            }

            return designSpeedRateTableElem;
        }
     }
    /// <summary>
    /// One radius with its rate. The rate stays as text because DesignSpeedRateTable accepts the
    /// markers NC and RC as well as numbers.
    /// </summary>
    public class RateEntry : IComparable<RateEntry>
    {
        private XmlElement m_xmlEntry;
        private double m_radius = 0.0;
        private string m_eRate = "";

        public RateEntry(XmlElement xmlElement)
        {
            m_xmlEntry = xmlElement;
            if (m_xmlEntry != null)
            {
                m_radius = Convert.ToDouble(m_xmlEntry.GetAttribute("radius"), System.Globalization.CultureInfo.InvariantCulture);
                m_eRate = m_xmlEntry.GetAttribute("eRate");
            }
        }

        public RateEntry(string erate, double radius)
        {
            m_radius = radius;
            m_eRate = erate;
        }
        
        public double Radius
        { 
            get
            {
                return m_radius;
            }
        }
        public string ERate
        {
            get
            {
                return m_eRate;
            }
        }

        /// <summary>
        /// Orders by rate text rather than by number, using culture-sensitive string comparison, so
        /// "10.0" sorts before "6.0".
        /// </summary>
        public int CompareTo(RateEntry other)
        {
            return this.ERate.CompareTo(other.ERate);
        }
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement rateEntry = doc.CreateElement("RateEntry", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("radius");
            attribute.Value = FormattingHelper.FormatDoubleForXml(m_radius);
            rateEntry.Attributes.Append(attribute);

            attribute = doc.CreateAttribute("eRate");
            attribute.Value = m_eRate;
            rateEntry.Attributes.Append(attribute);

            return rateEntry;
        }
    }
    /// <summary>
    /// An equation evaluated with the parent calculator's global and runtime variables plus its own
    /// variables, along with the list of speeds it applies to.
    /// </summary>
    public class RateEquation
    {
        private XmlElement m_xmlRateEquation;
        private EquationParser m_eqParser = null;
        private List<Variable> m_varList = new List<Variable>();
        private VariableTable m_varTable = new VariableTable();
        private string m_name = "";
        private string m_equation = "";
        private List<string> m_speeds = new List<string>();
        private SuperelevationCalculator m_parent;

        public RateEquation(XmlElement xmlElement, SuperelevationCalculator parent)
        {
            m_parent = parent;
            m_xmlRateEquation = xmlElement;
            if (m_xmlRateEquation != null)
            {
                m_name = m_xmlRateEquation.GetAttribute("name");
                m_equation = m_xmlRateEquation.GetAttribute("equation");
                double doubleValue = 0.0;
                if (m_equation.Contains(".") && FormattingHelper.CheckIfDoubleAndGetValue(m_equation, out doubleValue))
                {
                    m_equation = FormattingHelper.FormatDoubleForXml(doubleValue);
                }
                foreach (XmlNode node in m_xmlRateEquation.GetElementsByTagName("Variable"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    Variable var = new Variable(xmlElem);
                    m_varList.Add(var);
                }
                // Descendant search for the exact name "Speed" passes over the Speeds wrapper
                // written by CreateXmlElement and finds the Speed elements inside it.
                foreach (XmlNode node in m_xmlRateEquation.GetElementsByTagName("Speed"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    string speed = xmlElem.GetAttribute("speed");
                    m_speeds.Add(speed);
                }
            }
            m_eqParser = new EquationParser();
        }

        public RateEquation(string name, string equation, List<Variable> varList, List<string> speeds)
        {
            m_name = name;
            m_equation = equation;
            // Applies the same numeric-equation normalization as the XML constructor, through the
            // string overloads. Unlike the other list constructors here, this one copies the items
            // into its own lists.
            if (m_equation.Contains(".") && FormattingHelper.CheckIfDouble(m_equation))
            {
                m_equation = FormattingHelper.FormatDoubleForXml(m_equation);
            }
            foreach (Variable var in varList)
            {
                m_varList.Add(var);
            }
            foreach (string str in speeds)
            {
                m_speeds.Add(str);
            }
        }


        public string Name
        {
            set
            {
                m_name = value;
            }
            get
            {
                return m_name;
            }
        }
        public string Equation
        {
            get
            {
                return m_equation;
            }
        }
        public List<string> Speeds
        {
            get
            {
                return m_speeds;
            }
        }
        public List<Variable> Variables
        {
            get
            {
                return m_varList;
            }
        }

        /// <summary>
        /// Evaluates the equation afresh on each call. It adds the parent's global variables as
        /// constants, then this equation's variables, then the parent's runtime variables when
        /// present. The parser returns text, and empty text gives 0. Any exception is logged to the
        /// parent's log writer under "ComputeRate" and also gives 0, so a zero result can mean
        /// either outcome.
        /// </summary>
        public double ComputeRate()
        {
            double ERate = 0.0;
            // Resetting first keeps variables from an earlier call out of this evaluation.
            m_eqParser.ResetVariables();
            try
            {
                m_eqParser.AddConstants(m_parent.GlobalVariables);
                m_eqParser.AddVariables(m_varList);
                if (m_parent.RuntimeVariables != null)
                {
                    m_eqParser.AddVariables(m_parent.RuntimeVariables);
                }
                string ss = m_eqParser.Parse(m_equation, m_parent.LogWriter);
                if (ss != "")
                {
                    // Parsed with the invariant culture, so the text must use '.' as the decimal
                    // separator whatever the machine's locale.
                    ERate = double.Parse(ss, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    ERate = 0;
                }
                return ERate;
            }
            catch (System.Exception exception)
            {
                m_parent.LogWriter.AddErrorElement("ComputeRate", exception.Message);
                return 0;
            }
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement rateEquation = doc.CreateElement("RateEquation", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("name");
            attribute.Value = m_name;
            rateEquation.Attributes.Append(attribute);

            attribute = doc.CreateAttribute("equation");
            attribute.Value = FormattingHelper.FormatEquationForXml(m_equation);
            rateEquation.Attributes.Append(attribute);

            foreach (Variable var in m_varList)
            {
                rateEquation.AppendChild(var.CreateXmlElement(doc));
            }

            // Speeds go inside a single Speeds element, which is written even when the list is
            // empty.
            XmlElement speedsElem = doc.CreateElement("Speeds", "OpenRoads");
            foreach (string speed in m_speeds)
            {
                XmlElement speedElem = doc.CreateElement("Speed", "OpenRoads");
                attribute = doc.CreateAttribute("speed");
                attribute.Value = speed;
                speedElem.Attributes.Append(attribute);
                speedsElem.AppendChild(speedElem);
            }
            rateEquation.AppendChild(speedsElem);

            return rateEquation;
        }
    }
}
