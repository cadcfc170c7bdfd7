/*
 * Models a project's properties file whose root element is PELTELINProjectProperties: identity
 * attributes, a few text fields, and nested sections for financial and federal aid numbers,
 * contract details, and lists of locations, state roads and bridges. Two static methods load and
 * save the whole tree with XmlSerializer, and three instance methods join the stored number parts
 * into display strings. Every member starts with a default, so a tree built in code or read from a
 * file missing some elements still has its sections in place; values present in the file replace
 * those defaults.
 */
#region Using Directives

using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;

#endregion

namespace PELTELIN.CADD.Common.Xml
{
    [Serializable]
    [XmlRoot("PELTELINProjectProperties")]
    public class ProjectPropertiesXmlData
    {
        #region Nested Classes

        [Serializable]
        public class FinancialXmlData
        {
            [XmlElement("Item")]
            public string Item { get; set; } = "";

            [XmlElement("Segment")]
            public string Segment { get; set; } = "";

            [XmlElement("PhaseGroup")]
            public string PhaseGroup { get; set; } = "";

            [XmlElement("PhaseType")]
            public string PhaseType { get; set; } = "";

            [XmlElement("Sequence")]
            public string Sequence { get; set; } = "";
        }

        [Serializable]
        public class FederalAidNumberXmlData
        {
            [XmlElement("Route")]
            public string Route { get; set; } = "";

            [XmlElement("Improvement")]
            public string Improvement { get; set; } = "";

            /// <summary>
            /// When a file has no Type element, this default stays in place and appears at the end
            /// of GetFederalAidNumber's result.
            /// </summary>
            [XmlElement("Type")]
            public string Type { get; set; } = "A: STATEWIDE";
        }

        [Serializable]
        public class ContractXmlData
        {
            [XmlElement("ContractNumber")]
            public string ContractNumber { get; set; } = "";

            /// <summary>
            /// Defaults to the moment the object is created; a loaded file's ContractDate replaces
            /// it, but a file without one keeps the load time instead.
            /// </summary>
            [XmlElement("ContractDate")]
            public DateTime Date { get; set; } = DateTime.Now;

            [XmlElement("FirmName")]
            public string FirmName { get; set; } = "";

            [XmlElement("VendorNumber")]
            public string VendorNumber { get; set; } = "";
        }

        [Serializable]
        public class LocationsXmlData
        {
            /// <summary>
            /// Inside the Locations wrapper each entry is written as a repeated Location element,
            /// so the XML nests several Location elements inside one Locations element; StateRoads
            /// and Bridges follow the same pattern.
            /// </summary>
            [XmlElement("Location")]
            public List<LocationXmlData> Location { get; set; } = new List<LocationXmlData>();
        }

        [Serializable]
        public class LocationXmlData
        {
            [XmlElement("CountyName")]
            public string CountyName { get; set; } = "";

            [XmlElement("CountyCode")]
            public string CountyCode { get; set; } = "";

            [XmlElement("Section")]
            public string Section { get; set; } = "";

            [XmlElement("SubSection")]
            public string SubSection { get; set; } = "";

            [XmlElement("SectionDescription")]
            public string SectionDescription { get; set; } = "";

            [XmlElement("BeginningMilepost")]
            public string BeginningMilepost { get; set; } = "";

            [XmlElement("EndingMilepost")]
            public string EndingMilepost { get; set; } = "";
        }

        [Serializable]
        public class StateRoadsXmlData
        {
            [XmlElement("StateRoad")]
            public List<StateRoadXmlData> StateRoad { get; set; } = new List<StateRoadXmlData>();
        }

        [Serializable]
        public class StateRoadXmlData
        {
            [XmlElement("StateRoadNumber")]
            public string StateRoadNumber { get; set; } = "";
        }

        [Serializable]
        public class BridgesXmlData
        {
            [XmlElement("Bridge")]
            public List<BridgeXmlData> Bridge { get; set; } = new List<BridgeXmlData>();
        }

        [Serializable]
        public class BridgeXmlData
        {
            [XmlElement("BridgeNumber")]
            public string BridgeNumber { get; set; } = "";
        }

        #endregion

        [XmlAttribute]
        public string CADDPlatform { get; set; } = "";

        /// <summary>
        /// Taken from the version of the assembly holding this class each time an instance is
        /// built; reading a file replaces it with the stored attribute, so a loaded object reports
        /// the version that wrote it when the attribute is present.
        /// </summary>
        [XmlAttribute]
        public string SoftwareVersion { get; set; } = Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Like SoftwareVersion, set at construction and replaced by the file's attribute on load.
        /// </summary>
        [XmlAttribute]
        public DateTime CreateDateTime { get; set; } = DateTime.Now;

        [XmlElement("District")]
        public string District { get; set; } = "";

        [XmlElement("ProjectManager")]
        public string ProjectManager { get; set; } = "";

        [XmlElement("ProjectDescription")]
        public string ProjectDescription { get; set; } = "";

        [XmlElement("WorkMix")]
        public string WorkMix { get; set; } = "";

        [XmlElement("FinancialIdentificationNumber")]
        public FinancialXmlData FinancialIdentificationNumber { get; set; } = new FinancialXmlData();

        [XmlElement("FederalAidNumber")]
        public FederalAidNumberXmlData FederalAidNumber { get; set; } = new FederalAidNumberXmlData();

        [XmlElement("ContractInformation")]
        public ContractXmlData ContractInformation { get; set; } = new ContractXmlData();

        [XmlElement("Locations")]
        public LocationsXmlData Locations { get; set; } = new LocationsXmlData();

        [XmlElement("StateRoads")]
        public StateRoadsXmlData StateRoads { get; set; } = new StateRoadsXmlData();

        [XmlElement("Bridges")]
        public BridgesXmlData Bridges { get; set; } = new BridgesXmlData();

        // Deserialize ProjectProperties Xml file to object
        public static ProjectPropertiesXmlData DeserializeProjectPropertiesXMLFile(string projectPropertiesXmlFilePath)
        {
            ProjectPropertiesXmlData projectPropertiesXmlData = null;

            XmlSerializer serializer = new XmlSerializer(typeof(ProjectPropertiesXmlData));

            // FileMode.Open throws if the path does not exist; DTDs are ignored and no resolver is
            // set, so no external content is fetched. A malformed file makes Deserialize throw
            // InvalidOperationException.
            using (FileStream fileStream = new FileStream(projectPropertiesXmlFilePath, FileMode.Open))
            using (XmlReader xmlReader = XmlReader.Create(fileStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
            {
                projectPropertiesXmlData = (ProjectPropertiesXmlData)serializer.Deserialize(xmlReader);
            }

            return projectPropertiesXmlData;
        }

        // Serialize ProjectProperties object to xml file
        public static void SerializeProjectPropertiesXMLFile(ProjectPropertiesXmlData projectPropertiesXMLData, string projectPropertiesXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ProjectPropertiesXmlData));

            // Creates or overwrites the target file; disposing the writer flushes it before the
            // method returns.
            using (TextWriter writer = new StreamWriter(projectPropertiesXmlFilePath))
            {
                serializer.Serialize(writer, projectPropertiesXMLData);
            }
        }

        public string GetFinancialIdentificationNumber()
        {
            string item        = this.FinancialIdentificationNumber.Item,
                   segment     = this.FinancialIdentificationNumber.Segment,
                   phaseGroup  = this.FinancialIdentificationNumber.PhaseGroup,
                   phaseType   = this.FinancialIdentificationNumber.PhaseType,
                   sequence    = this.FinancialIdentificationNumber.Sequence;

            // Joins the five parts with dashes, with the phase group and phase type run together:
            // Item 123456, Segment 1, PhaseGroup 5, PhaseType 2, Sequence 01 give 123456-1-52-01,
            // and all-empty parts give ---.
            return $"{item}-{segment}-{phaseGroup}{phaseType}-{sequence}";
        }

        public string GetFinancialProjectNumber()
        {
            string item = this.FinancialIdentificationNumber.Item,
                   segment = this.FinancialIdentificationNumber.Segment,
                   phaseGroup = this.FinancialIdentificationNumber.PhaseGroup,
                   phaseType = this.FinancialIdentificationNumber.PhaseType,
                   sequence = this.FinancialIdentificationNumber.Sequence;

            // The same five parts with no separators, so the example above gives 12345615201.
            return $"{item}{segment}{phaseGroup}{phaseType}{sequence}";
        }

        public string GetFederalAidNumber()
        {
            string improvement = this.FederalAidNumber.Improvement;
            string route = this.FederalAidNumber.Route;
            string type = this.FederalAidNumber.Type;

            // Puts Improvement before Route although the XML stores Route first: Improvement 1234,
            // Route 567 and the default Type give 1234-567-A: STATEWIDE.
            return improvement + "-" + route + "-" + type;
        }
    }
}
