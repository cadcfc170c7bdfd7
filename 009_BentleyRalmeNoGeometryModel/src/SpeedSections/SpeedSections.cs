/*
 * Converts road speed settings between an in-memory options object and XML. RoadDefinitionOptions
 * holds a road definition's name, method type, speed limits, acceleration and deceleration rates,
 * curve speed-change flag and a speed-to-friction-factor table of FrictionFactorTableEntry rows.
 * RoadDefinitionXML writes such an object to an OpenRoads/RoadDefinition/FrictionFactorTable
 * string with SaveRoadDefinition and reads one back with LoadRoadDefinition. Its XmlElement
 * constructor instead parses an element into its own read-only properties and hands the table to
 * FrictionFactorTableXML and FrictionFactorTableEntryXML. Numbers are written and read with the
 * invariant culture on every path, so a saved string loads the same way under any locale.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace Bentley.RalmeNo.GeometryModel.SpeedSections
    {
    /// <summary>
    /// Settings object passed to SaveRoadDefinition and returned by LoadRoadDefinition; every field
    /// starts at its type default (null strings, 0, false) until it is set.
    /// </summary>
    public class RoadDefinitionOptions
        {
        public RoadDefinitionOptions()
            {

            }

        private string m_name;
        private string m_methodType;
        private double m_maxSpeed;
        private double m_minSpeed;
        private double m_accelRate;
        private double m_decelRate;
        private bool m_allowSpeedChange;

        /// <summary>
        /// Appends without sorting or checking for an existing entry at the same speed, so the
        /// table keeps insertion order and may hold several rows for one speed.
        /// </summary>
        public void AddEntry(FrictionFactorTableEntry entry)
            {
            m_frictionFactorList.Add(entry);
            }

        public string Name
            {
            get { return m_name; }
            set { m_name = value; }
            }

        public string MethodType
            {
            get { return m_methodType; }
            set { m_methodType = value; }
            }

        public double MaxSpeed
            {
            get { return m_maxSpeed; }
            set { m_maxSpeed = value; }
            }

        public double MinSpeed
            {
            get { return m_minSpeed; }
            set { m_minSpeed = value; }
            }

        public double AccelRate
            {
            get { return m_accelRate; }
            set { m_accelRate = value; }
            }

        public double DecelRate
            {
            get { return m_decelRate; }
            set { m_decelRate = value; }
            }

        public bool AllowSpeedChange
            {
            get { return m_allowSpeedChange; }
            set { m_allowSpeedChange = value; }
            }

        /// <summary>
        /// Returns the owned list itself, not a copy, so callers that add or remove items change
        /// this object's table; SaveRoadDefinition writes the entries in this list's order.
        /// </summary>
        public List<FrictionFactorTableEntry> FrictionFactorTable
            {
            get { return m_frictionFactorList; }
            }

        /// <summary>
        /// Created along with the object, so AddEntry and FrictionFactorTable never see null, and
        /// an object with no entries saves as an empty FrictionFactorTable element.
        /// </summary>
        private List<FrictionFactorTableEntry> m_frictionFactorList = new List<FrictionFactorTableEntry>();
        }

    /// <summary>
    /// One row of the friction table, a speed paired with its friction factor; no units or ranges
    /// are enforced.
    /// </summary>
    public class FrictionFactorTableEntry
        {
        public double Speed
            {
            get { return m_speed; }
            set { m_speed = value; }
            }

        private double m_speed;

        public double FrictionFactor
            {
            get { return m_frictionFactor; }
            set { m_frictionFactor = value; }
            }

        private double m_frictionFactor;
        }

    /// <summary>
    /// Serves two roles: an instance built from an XmlElement exposes that element's values through
    /// read-only properties, while an instance from the parameterless constructor acts as a
    /// converter through SaveRoadDefinition and LoadRoadDefinition, which never touch the parsed
    /// fields.
    /// </summary>
    public class RoadDefinitionXML
        {
        /// <summary>
        /// Replaced on each SaveRoadDefinition or LoadRoadDefinition call, so it only holds the
        /// last document built or parsed.
        /// </summary>
        private XmlDocument m_xmlDocument;
        private XmlElement m_xmlElement;

        private string m_name;
        private string m_methodType;
        private double m_maxSpeed;
        private double m_minSpeed;
        private double m_accelRate;
        private double m_decelRate;
        private bool m_allowSpeedChange;
        private const String XML_Attribute_ITALIAN = "Italian";
        /// <summary>
        /// Stays null when the source element has no FrictionFactorTable descendant or when the
        /// parameterless constructor is used.
        /// </summary>
        private FrictionFactorTableXML m_frictionFactorTable;

        public RoadDefinitionXML()
            {

            }
        public RoadDefinitionXML(XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;

            var str = m_xmlElement.GetAttribute("name");

            if (str != null && str.Length > 0)
                {
                m_name = str;
                }
            else
                {
                m_name = "";
                }

            str = m_xmlElement.GetAttribute("maxSpeed");

            if (str != null && str.Length > 0)
                {
                // The invariant culture expects a decimal point, e.g. "80.5" gives 80.5 on any
                // machine locale, which matches the text SaveRoadDefinition writes.
                m_maxSpeed = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                m_maxSpeed = 0;
                }

            str = m_xmlElement.GetAttribute("minSpeed");

            if (str != null && str.Length > 0)
                {
                m_minSpeed = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                m_minSpeed = 0;
                }
            str = m_xmlElement.GetAttribute("accelerationRate");

            if (str != null && str.Length > 0)
                {
                m_accelRate = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                m_accelRate = 0;
                }

            str = m_xmlElement.GetAttribute("decelerationRate");

            if (str != null && str.Length > 0)
                {
                m_decelRate = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                m_decelRate = 0;
                }

            str = m_xmlElement.GetAttribute("allowSpeedChangeOnCurves");

            if (str != null && str.Length > 0)
                {
                // Convert.ToBoolean accepts "True" or "False" in any letter case, as
                // SaveRoadDefinition writes them; other text such as "1" throws FormatException.
                m_allowSpeedChange = Convert.ToBoolean(str, CultureInfo.InvariantCulture);
                }
            else
                {
                m_allowSpeedChange = false;
                }

            str = m_xmlElement.GetAttribute("methodType");

            if (str != null && str.Length > 0)
                {
                m_methodType = str;
                }
            else
                {
                m_methodType = "";
                }

            // GetElementsByTagName searches all descendants, not just direct children, so a nested
            // FrictionFactorTable is found as well.
            XmlNodeList xmlNodeList = m_xmlElement.GetElementsByTagName("FrictionFactorTable");

            // Each match replaces the table from the previous pass, so when several exist the last
            // one in document order is kept.
            foreach (XmlNode node in xmlNodeList)
                {
                m_frictionFactorTable = new FrictionFactorTableXML(node as XmlElement);
                }
            }

        #region Properties
        /// <summary>
        /// Read-only views of the values parsed by the XmlElement constructor; after the
        /// parameterless constructor they return null strings, 0 and false.
        /// </summary>
        public string Name { get { return m_name; } }
        public string MethodType { get { return m_methodType; } }
        public double MaxSpeed { get { return m_maxSpeed; } }
        public double MinSpeed { get { return m_minSpeed; } }
        public double AccelRate { get { return m_accelRate; } }
        public double DecelRate { get { return m_decelRate; } }
        public bool AllowSpeedChange { get { return m_allowSpeedChange; } }
        public FrictionFactorTableXML FrictionFactorTable { get { return m_frictionFactorTable; } }
        #endregion

        /// <summary>
        /// Builds a fresh document, so nothing from an earlier call or from the constructor's
        /// element carries over. The result has the shape OpenRoads &gt; RoadDefinition &gt;
        /// FrictionFactorTable &gt; FrictionFactorTableEntry, with one entry per settings row in
        /// list order.
        /// </summary>
        public String SaveRoadDefinition(RoadDefinitionOptions settings)
            {
            m_xmlDocument = new XmlDocument();

            //prepend xml declaration
            XmlDeclaration xmldecl;
            // The declaration is attached to the document, but the method returns only the root
            // element's OuterXml, so the returned string does not contain it.
            xmldecl = m_xmlDocument.CreateXmlDeclaration("1.0", "iso-8859-1", "yes");

            // Create the root element    
            m_xmlDocument.AppendChild(xmldecl);
            XmlElement tempRoot = m_xmlDocument.CreateElement("OpenRoads");

            m_xmlDocument.AppendChild(tempRoot);

            m_xmlElement = m_xmlDocument.CreateElement("RoadDefinition");


            m_xmlElement.SetAttribute("name", settings.Name);
            m_xmlElement.SetAttribute("methodType", settings.MethodType);
            m_xmlElement.SetAttribute("accelerationRate", settings.AccelRate.ToString(CultureInfo.InvariantCulture));
            // bool.ToString gives "True" or "False", which LoadRoadDefinition reads back with
            // bool.TryParse.
            m_xmlElement.SetAttribute("allowSpeedChangeOnCurves", settings.AllowSpeedChange.ToString());
            m_xmlElement.SetAttribute("decelerationRate", settings.DecelRate.ToString(CultureInfo.InvariantCulture));
            m_xmlElement.SetAttribute("maxSpeed", settings.MaxSpeed.ToString(CultureInfo.InvariantCulture));
            m_xmlElement.SetAttribute("minSpeed", settings.MinSpeed.ToString(CultureInfo.InvariantCulture));

            XmlElement element1 = m_xmlDocument.CreateElement("FrictionFactorTable");

            m_xmlElement.AppendChild(element1);

            foreach (var entry in settings.FrictionFactorTable)
                {
                XmlElement tableEntry = m_xmlDocument.CreateElement("FrictionFactorTableEntry");

                // E.g. an entry with Speed 60 and FrictionFactor 0.15 becomes speed="60"
                // frictionFactor="0.15".
                tableEntry.SetAttribute("speed", entry.Speed.ToString(CultureInfo.InvariantCulture));
                tableEntry.SetAttribute("frictionFactor", entry.FrictionFactor.ToString(CultureInfo.InvariantCulture));

                element1.AppendChild(tableEntry);
                }
            m_xmlElement.AppendChild(element1);

            tempRoot.AppendChild(m_xmlElement);

            return tempRoot.OuterXml;
            }



        /// <summary>
        /// Returns null for a null or empty string. Otherwise it returns a new options object
        /// filled from the RoadDefinition elements found anywhere in the fragment, or left at its
        /// defaults when there are none. Malformed XML makes LoadXml throw XmlException.
        /// </summary>
        public RoadDefinitionOptions LoadRoadDefinition(String xmlFragment)
            {
            RoadDefinitionOptions selected = null;

            if (!string.IsNullOrEmpty(xmlFragment))
                {
                selected = new RoadDefinitionOptions();
                m_xmlDocument = new XmlDocument();

                m_xmlDocument.LoadXml(xmlFragment);

                XmlNodeList roadDefinitionList = m_xmlDocument.GetElementsByTagName("RoadDefinition");

                if (roadDefinitionList != null)
                    {
                    // With several RoadDefinition elements, the scalar settings come from the last
                    // one, while friction entries from all of them build up in one list.
                    foreach (XmlNode rdNode in roadDefinitionList)
                        {
                        // The name and methodType attributes and the four speed and rate
                        // attributes are required: a missing one makes the indexer return null so
                        // .Value throws NullReferenceException, and a non-numeric value throws
                        // FormatException.
                        selected.Name = rdNode.Attributes["name"].Value;
                        selected.MethodType = rdNode.Attributes["methodType"].Value;
                        selected.MinSpeed = Convert.ToDouble(rdNode.Attributes["minSpeed"].Value, CultureInfo.InvariantCulture);
                        selected.MaxSpeed = Convert.ToDouble(rdNode.Attributes["maxSpeed"].Value, CultureInfo.InvariantCulture);
                        selected.AccelRate = Convert.ToDouble(rdNode.Attributes["accelerationRate"].Value, CultureInfo.InvariantCulture);
                        selected.DecelRate = Convert.ToDouble(rdNode.Attributes["decelerationRate"].Value, CultureInfo.InvariantCulture);

                        // Unlike the other attributes, this one is optional and lenient: when it
                        // is missing or cannot be parsed as a boolean, AllowSpeedChange keeps its
                        // default of false.
                        XmlAttribute allowAttribute = rdNode.Attributes["allowSpeedChangeOnCurves"];
                        bool allowSpeedChange;
                        if (allowAttribute != null && bool.TryParse(allowAttribute.Value, out allowSpeedChange))
                            {
                            selected.AllowSpeedChange = allowSpeedChange;
                            }

                        // SelectSingleNode only finds a direct FrictionFactorTable child; without
                        // one it returns null and reading ChildNodes throws
                        // NullReferenceException. Every child node is read as an entry without a
                        // check of its name, unlike in FrictionFactorTableXML.
                        foreach (XmlNode child in rdNode.SelectSingleNode("FrictionFactorTable").ChildNodes)
                            {
                            FrictionFactorTableEntry entry = new FrictionFactorTableEntry();
                            entry.Speed = Convert.ToDouble(child.Attributes["speed"].Value, CultureInfo.InvariantCulture);
                            entry.FrictionFactor = Convert.ToDouble(child.Attributes["frictionFactor"].Value, CultureInfo.InvariantCulture);

                            selected.AddEntry(entry);
                            }
                        }
                    }
                }

            return selected;
            }
        }

    /// <summary>
    /// Gathers the rows of a FrictionFactorTable element for RoadDefinitionXML's constructor.
    /// </summary>
    public class FrictionFactorTableXML
        {
        private XmlElement m_xmlElement;

        private List<FrictionFactorTableEntryXML> m_tableEntries = new List<FrictionFactorTableEntryXML>();

        public FrictionFactorTableXML(XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;

            // Keeps only direct children named FrictionFactorTableEntry, in document order; text,
            // comments and other elements are skipped, so an empty table gives an empty list.
            foreach (XmlNode child in m_xmlElement.ChildNodes)
                {
                if (child.Name == "FrictionFactorTableEntry")
                    {
                    FrictionFactorTableEntryXML entry = new FrictionFactorTableEntryXML(child as XmlElement);

                    m_tableEntries.Add(entry);
                    }
                }
            }

        public List<FrictionFactorTableEntryXML> FrictionFactorTableEntries { get { return m_tableEntries; } }
        }

    /// <summary>
    /// Inherits Speed and FrictionFactor from FrictionFactorTableEntry, so these parsed rows can be
    /// used wherever a plain entry is accepted, such as RoadDefinitionOptions.AddEntry.
    /// </summary>
    public class FrictionFactorTableEntryXML : FrictionFactorTableEntry
        {
        private XmlElement m_xmlElement;

        /// <summary>
        /// A missing attribute gives 0, e.g. &lt;FrictionFactorTableEntry speed="50"/&gt; yields
        /// Speed 50 and FrictionFactor 0; non-numeric text throws FormatException.
        /// </summary>
        public FrictionFactorTableEntryXML(XmlElement xmlElement)
            {
            m_xmlElement = xmlElement;

            var str = m_xmlElement.GetAttribute("speed");

            if (str != null && str.Length > 0)
                {
                Speed = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                Speed = 0;
                }

            str = m_xmlElement.GetAttribute("frictionFactor");

            if (str != null && str.Length > 0)
                {
                FrictionFactor = Convert.ToDouble(str, CultureInfo.InvariantCulture);
                }
            else
                {
                FrictionFactor = 0;
                }
            }
        }
    }
