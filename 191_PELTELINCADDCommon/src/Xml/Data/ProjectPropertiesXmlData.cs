/*
 * Holds a project's properties under a PELTELINProjectProperties root. Platform, version and
 * creation time are attributes; district, manager, description and work mix follow as elements,
 * along with nested groups for the financial id, federal aid number, contract, locations, state
 * roads and bridges. XmlSerializer reads and writes the whole object, and three helpers build
 * display strings from the financial and federal aid parts. Every member starts with a default, so
 * a new instance serializes completely, and elements missing from a file keep those defaults after
 * reading.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Xml.Serialization;


namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    [XmlRoot("PELTELINProjectProperties")]
    public class ProjectPropertiesXmlData
    {


        #region Public Classes

        /// <summary>
        /// Holds the parts of the financial identification number, which the two getters below join
        /// in different ways.
        /// </summary>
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
            /// This default applies both to new instances and to files that have no Type element.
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
            /// Defaults to the local time at construction. A value in the file replaces it on
            /// reading; if the element is missing, the time of reading stays.
            /// </summary>
            [XmlElement("ContractDate")]
            public DateTime Date { get; set; } = DateTime.Now;

            [XmlElement("FirmName")]
            public string FirmName { get; set; } = "";

            [XmlElement("VendorNumber")]
            public string VendorNumber { get; set; } = "";
        }

        /// <summary>
        /// This wrapper makes locations appear as repeated &lt;Location&gt; elements inside a
        /// single &lt;Locations&gt; element.
        /// </summary>
        [Serializable]
        public class LocationsXmlData
        {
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

        /// <summary>
        /// Uses the same wrapper pattern: repeated &lt;StateRoad&gt; elements inside one
        /// &lt;StateRoads&gt; element.
        /// </summary>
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
        #region Public Properties

        [XmlAttribute]
        public string CADDPlatform { get; set; } = "";

        [XmlAttribute]
        public string SoftwareVersion { get; set; } = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();

        /// <summary>
        /// Set to the current time at construction. A saved value replaces it on reading.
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

        #endregion

        #region Public Methods
        /// <summary>
        /// Example: Item "123456", Segment "1", PhaseGroup "5", PhaseType "2" and Sequence "01"
        /// give "123456-1-52-01". Phase group and phase type are joined without a dash.
        /// </summary>
        public string GetFinancialIdentificationNumber()
        {
            return FinancialIdentificationNumber.Item + "-" + FinancialIdentificationNumber.Segment + "-" + FinancialIdentificationNumber.PhaseGroup + FinancialIdentificationNumber.PhaseType + "-" + FinancialIdentificationNumber.Sequence;
        }

        /// <summary>
        /// Uses the same parts with no separators, so the example above gives "12345615201".
        /// </summary>
        public string GetFinancialProjectNumber()
        {
            return FinancialIdentificationNumber.Item + FinancialIdentificationNumber.Segment + FinancialIdentificationNumber.PhaseGroup + FinancialIdentificationNumber.PhaseType + FinancialIdentificationNumber.Sequence;
        }
        /// <summary>
        /// Improvement comes before Route. With Improvement "X", Route "9" and the default type,
        /// the result is "X-9-A: STATEWIDE".
        /// </summary>
        public string GetFederalAidNumber()
        {
            return FederalAidNumber.Improvement + "-" + FederalAidNumber.Route + "-" + FederalAidNumber.Type;
        }
        #endregion

        #region Deserialize/Serialized Region
        public static ProjectPropertiesXmlData DeserializeProjectPropertiesXMLFile(string filePath)
        {
            //Deserialize
            ProjectPropertiesXmlData xmlData = null;
            XmlSerializer ser = new XmlSerializer(typeof(ProjectPropertiesXmlData));
            // A missing file throws FileNotFoundException, and XML the serializer cannot map
            // raises InvalidOperationException.
            using (FileStream fs = new FileStream(filePath, FileMode.Open))
            {
                xmlData = (ProjectPropertiesXmlData)ser.Deserialize(fs);
            }
            return xmlData;
        }

        public static void SerializeProjectPropertiesXMLFile(ProjectPropertiesXmlData projectPropertiesXMLData, string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(ProjectPropertiesXmlData));
            // Creates the file or overwrites an existing one with the full property set.
            using (TextWriter writer = new StreamWriter(filePath))
            {
                ser.Serialize(writer, projectPropertiesXMLData);
            }
        }
        #endregion
    }

}
