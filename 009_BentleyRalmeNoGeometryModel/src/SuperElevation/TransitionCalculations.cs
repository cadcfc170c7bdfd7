/*
 * Models transition-length lookup data for each design speed. TransitionCalculations owns
 * TransitionTable and TransitionEquation lists plus an adjustment equation text. Each
 * TransitionTable holds RotatedLanesTable objects keyed by the number of rotated lanes, and each
 * of those holds TransitionEntry pairs of rate and length. RotatedLanesTable.GetLength finds the
 * entries that bracket a rate and returns or interpolates a length. Tables can be read from XML,
 * filled through AddEntry, combined with Merge and written back through CreateXmlElement.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class TransitionCalculations
    {
        private List<TransitionTable> m_transitionTables = new List<TransitionTable>();
        private List<TransitionEquation> m_transitionEquations = new List<TransitionEquation>();
        private XmlElement m_xmlElement;
        private string m_transitionAdjustmentEquation = "";

        public TransitionCalculations(XmlElement xmlElement, SuperelevationCalculator parent)
        {
            m_xmlElement = xmlElement;
            // GetAttribute gives "" when the attribute is missing. The parent is passed on only to
            // the TransitionEquation objects.
            m_transitionAdjustmentEquation = m_xmlElement.GetAttribute("transitionAdjustmentEquation");
            // Descendant search, so TransitionTable and TransitionEquation elements at any depth
            // are collected.
            foreach (XmlNode node in m_xmlElement.GetElementsByTagName("TransitionTable"))
            {
                XmlElement xmlElem = node as XmlElement;
                TransitionTable tTable = new TransitionTable(xmlElem);
                m_transitionTables.Add(tTable);
            }
            foreach (XmlNode node in m_xmlElement.GetElementsByTagName("TransitionEquation"))
            {
                XmlElement xmlElem = node as XmlElement;
                TransitionEquation transitionEq = new TransitionEquation(xmlElem, parent);
                m_transitionEquations.Add(transitionEq);
            }
        }

        /// <summary>
        /// Null lists keep the empty defaults and non-null lists are stored by reference. The
        /// adjustment equation stays "".
        /// </summary>
        public TransitionCalculations(List<TransitionTable> transitionTables, List<TransitionEquation> transitionEquations)
        {
            if (transitionTables != null)
            {
                m_transitionTables = transitionTables;
            }
            if (transitionEquations != null)
            {
                m_transitionEquations = transitionEquations;
            }
        }

        public string TransitionAdjustmentEquation
        {
            get
            {
                if (null != m_transitionAdjustmentEquation && m_transitionAdjustmentEquation.Length > 0)
                {
                    return m_transitionAdjustmentEquation;
                }

                return "";
            }
        }
        public List<TransitionTable> TransitionTables
        { 
            get
            {
                return m_transitionTables;
            }
        }
        public List<TransitionEquation> TransitionEquations
        { 
            get
            {
                return m_transitionEquations;
            }
        }

        /// <summary>
        /// The adjustment equation is not written. Only the tables, and after them the equations,
        /// become child elements.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement transitionCal = doc.CreateElement("TransitionCalculations", "OpenRoads");
            foreach (TransitionTable tTable in m_transitionTables)
            {
                transitionCal.AppendChild(tTable.CreateXmlElement(doc));
            }
            foreach (TransitionEquation tEquation in m_transitionEquations)
            {
                transitionCal.AppendChild(tEquation.CreateXmlElement(doc));
            }
            return transitionCal;
        }
    }

    /// <summary>
    /// Transition lengths for one speed text, split into one RotatedLanesTable per number of
    /// rotated lanes. Equality and ordering use only the speed text, so ordering is textual and
    /// "100" sorts before "60".
    /// </summary>
    public class TransitionTable : IComparable<TransitionTable>, IEquatable<TransitionTable>
    {
        private XmlElement m_xmlTransitionTable;
        private List<RotatedLanesTable> m_rotatedLanesTables = new List<RotatedLanesTable>();
        private string m_speed = "";
        public TransitionTable(XmlElement xmlElement)
        {
            m_xmlTransitionTable = xmlElement;
            if (m_xmlTransitionTable != null)
            {
                m_speed = m_xmlTransitionTable.GetAttribute("speed");
                foreach (XmlNode node in m_xmlTransitionTable.GetElementsByTagName("RotatedLanesTable"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    RotatedLanesTable rlTable = new RotatedLanesTable(xmlElem);
                    m_rotatedLanesTables.Add(rlTable);
                }
            }
        }

        public TransitionTable(string speed)
        {
            m_speed = speed;
        }
        public string Speed
        { 
            get
            {
                return m_speed;
            }
        }
        public List<RotatedLanesTable> RotatedLanesTables
        {
            get
            {
                return m_rotatedLanesTables;
            }
        }
        /// <summary>
        /// With no lane tables yet, this creates table "1" for the two-lane length and table "2"
        /// for the four-lane length. Otherwise each existing table with one or two rotated lanes
        /// gets the matching length, and tables for other counts are left alone. If only table "1"
        /// exists, the four-lane length is not stored, and a rate already present in a table is
        /// ignored there.
        /// </summary>
        public void AddEntry(string eRate, double twoLane, double fourLane)
        {
            if (m_rotatedLanesTables.Count == 0)
            {
                RotatedLanesTable table1 = new RotatedLanesTable("1");
                table1.AddEntry(eRate, twoLane);
                m_rotatedLanesTables.Add(table1);
                RotatedLanesTable table2 = new RotatedLanesTable("2");
                table2.AddEntry(eRate, fourLane);
                m_rotatedLanesTables.Add(table2);
            }
            else
            {
                foreach (RotatedLanesTable table in m_rotatedLanesTables)
                {
                    if (table.NRotatedLanes == 1)
                    {
                        table.AddEntry(eRate, twoLane);
                    }
                    else if (table.NRotatedLanes == 2)
                    {
                        table.AddEntry(eRate, fourLane);
                    }
                }
            }
        }
        /// <summary>
        /// Replaces the table with the same lane count in place, or appends a new one without
        /// sorting.
        /// </summary>
        public void OverwriteRotatedLanesTable(RotatedLanesTable newTable)
        {
            RotatedLanesTable oldTable = null;
            foreach (RotatedLanesTable table in m_rotatedLanesTables)
            {
                if (table.NRotatedLanes == newTable.NRotatedLanes)
                {
                    oldTable = table;
                    break;
                }
            }
            if (oldTable != null)
            {
                m_rotatedLanesTables[m_rotatedLanesTables.IndexOf(oldTable)] = newTable;
            }
            else
            {
                m_rotatedLanesTables.Add(newTable);
            }
        }

        /// <summary>
        /// Creates or fills only the one-lane table. A later three-argument AddEntry then finds a
        /// table already present and does not create table "2".
        /// </summary>
        public void AddEntry(string eRate, double twoLane)
        {
            if (m_rotatedLanesTables.Count == 0)
            {
                RotatedLanesTable table1 = new RotatedLanesTable("1");
                table1.AddEntry(eRate, twoLane);
                m_rotatedLanesTables.Add(table1);
            }
            else
            {
                foreach (RotatedLanesTable table in m_rotatedLanesTables)
                {
                    if (table.NRotatedLanes == 1)
                    {
                        table.AddEntry(eRate, twoLane);
                    }
                }
            }
        }
        /// <summary>
        /// Acts only when the speed text matches. Each of this table's lane tables merges with the
        /// other's table of the same lane count; Find returns null when there is none, and
        /// RotatedLanesTable.Merge ignores null. Lane tables found only in the other table are not
        /// added.
        /// </summary>
        public void Merge(TransitionTable otherT)
        {
            if (Speed == otherT.Speed)
            {
                foreach (RotatedLanesTable rTable in m_rotatedLanesTables)
                {
                    rTable.Merge(otherT.RotatedLanesTables.Find(r => r.NRotatedLanes == rTable.NRotatedLanes));
                }
            }
        }
        
        public int CompareTo(TransitionTable other)
        {
            return this.Speed.CompareTo(other.Speed);
        }

        public bool Equals(TransitionTable other)
        {
            return this.Speed.Equals(other.Speed);
        }

        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement trTableElem = doc.CreateElement("TransitionTable", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("speed");
            attribute.Value = m_speed;
            trTableElem.Attributes.Append(attribute);

            foreach (RotatedLanesTable rlTable in m_rotatedLanesTables)
            {
                trTableElem.AppendChild(rlTable.CreateXmlElement(doc));
            }

            return trTableElem;
        }
    }
    /// <summary>
    /// Transition entries for one number of rotated lanes. That number is stored as text and parsed
    /// on every NRotatedLanes read.
    /// </summary>
    public class RotatedLanesTable : IEquatable<RotatedLanesTable>
    {
        private XmlElement m_xmlRotatedLanesTable;
        private string m_nRotatedLanes = "";
        private List<TransitionEntry> m_transitionEntries = new List<TransitionEntry>();

        public RotatedLanesTable(XmlElement xmlElement)
        {
            m_xmlRotatedLanesTable = xmlElement;
            if (m_xmlRotatedLanesTable != null)
            {
                m_nRotatedLanes = m_xmlRotatedLanesTable.GetAttribute("nRotatedLanes");
                foreach (XmlNode node in m_xmlRotatedLanesTable.GetElementsByTagName("TransitionEntry"))
                {
                    XmlElement xmlElem = node as XmlElement;
                    TransitionEntry transitionEntry = new TransitionEntry(xmlElem);
                    m_transitionEntries.Add(transitionEntry);
                }
            }
        }

        public RotatedLanesTable(string nRotatedLanes)
        {
            m_nRotatedLanes = nRotatedLanes;
        }

        /// <summary>
        /// The entry is built before the check but appended only when no entry has the same rate
        /// text, so the first length given for a rate wins.
        /// </summary>
        public void AddEntry(string eRate, double length)
        {
            TransitionEntry tEntry = new TransitionEntry(eRate, length);
            foreach (TransitionEntry entry in m_transitionEntries)
            {
                if (entry.ERate == eRate)
                {
                    return;
                }
            }
            m_transitionEntries.Add(tEntry);
        }

        public int NRotatedLanes
        {
            get
            {
                // Convert.ToInt32 runs on the stored text, so a table read from XML without an
                // nRotatedLanes attribute throws here.
                return Convert.ToInt32(m_nRotatedLanes);
            }
        }
        public List<TransitionEntry> TransitionEntries
        { 
            get
            {
                return m_transitionEntries;
            }
        }
        /// <summary>
        /// Uses the first entry whose rate is at or above the given rate. A rate at or below the
        /// first entry takes the first length, and a rate above every entry takes the last length.
        /// In between, the length is interpolated linearly, or the upper entry's length is used
        /// when interpolation is off. Example: entries (2.0, 30) and (4.0, 50) with rate 3.0 give
        /// index 1 and 30 + (50 - 30) * (3.0 - 2.0) / (4.0 - 2.0) = 40. No entries gives 0.0.
        /// </summary>
        public double GetLength(double eRate, bool bInterpolate)
        {
            if (m_transitionEntries.Count > 0)
            {
                int index = GetEntryIndex(eRate);

                if (index == 0)
                {
                    return m_transitionEntries[0].Length;
                }
                else if (index == m_transitionEntries.Count)
                {
                    return m_transitionEntries[index - 1].Length;
                }
                else if (bInterpolate)
                {
                    double tLength1 = m_transitionEntries[index - 1].Length;
                    double tLength2 = m_transitionEntries[index].Length;
                    double tRate1 = FormattingHelper.ConvertToDouble(m_transitionEntries[index - 1].ERate);
                    double tRate2 = FormattingHelper.ConvertToDouble(m_transitionEntries[index].ERate);
                    double interpolatedLength = tLength1 + ((tLength2 - tLength1) * ((eRate - tRate1) / (tRate2 - tRate1)));
                   
                    return interpolatedLength;
                }
                else
                {
                    return m_transitionEntries[index].Length;
                }
            }
            else
            {
                return 0.0;
            }
        }

        /// <summary>
        /// Linear scan returning the first entry whose rate is greater than or within slope
        /// tolerance of the given rate; Count means none qualifies. This brackets the rate
        /// correctly only when the entries ascend by rate.
        /// </summary>
        private int GetEntryIndex(double eRate)
        {
            for (int i = 0; i < m_transitionEntries.Count; i++)
            {
                double tRate = FormattingHelper.ConvertToDouble(m_transitionEntries[i].ERate);
                if (eRate <= tRate || Bentley.RalmeNo.LinearGeometry.ComparisonHelpers.SlopesNearEqual(eRate, tRate))
                {
                    return i;
                }
            }
            return m_transitionEntries.Count;
        }

        /// <summary>
        /// Both Contains overloads match on exact rate text.
        /// </summary>
        public bool Contains(string newERate)
        {
            foreach (TransitionEntry existingEntry in m_transitionEntries)
            {
                if (existingEntry.ERate == newERate)
                {
                    return true;
                }
            }
            return false;
        }
        
        /// <summary>
        /// Compares the lane-count text, so "1" and "01" are unequal even though NRotatedLanes
        /// gives 1 for both.
        /// </summary>
        public bool Equals(RotatedLanesTable obj)
        {
            return this.m_nRotatedLanes.Equals(obj.m_nRotatedLanes);
        }

        public bool Contains(TransitionEntry entry)
        {
            foreach (TransitionEntry entry2 in this.m_transitionEntries)
            {
                if (entry2.ERate == entry.ERate)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// A null table or a different lane count does nothing. Entries with new rate text are
        /// appended, and the list is then sorted by TransitionEntry's own comparison, which sets
        /// the order that GetEntryIndex scans.
        /// </summary>
        public void Merge(RotatedLanesTable otherT)
        {
            if (otherT != null && NRotatedLanes == otherT.NRotatedLanes)
            {
                foreach (TransitionEntry entry in otherT.TransitionEntries)
                {
                    if (!Contains(entry))
                    {
                        TransitionEntries.Add(entry);
                    }
                }
                m_transitionEntries.Sort();
            }
        }
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement rLTableElem = doc.CreateElement("RotatedLanesTable", "OpenRoads");

            XmlAttribute attribute = doc.CreateAttribute("nRotatedLanes");
            attribute.Value = m_nRotatedLanes;
            rLTableElem.Attributes.Append(attribute);

            foreach (TransitionEntry entry in this.m_transitionEntries)
            {
                rLTableElem.AppendChild(entry.CreateXmlElement(doc));
            }

            return rLTableElem;
        }
    }
}
