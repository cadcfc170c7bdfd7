/*
 * Holds a collection of soil borings and maps it to and from an XML file rooted at
 * BoreHolesXMLData. Each BoreHole has identifying attributes, a description and a location, plus
 * lists of fluid losses, blow counts, strata and lab tests. The static methods serialize or
 * deserialize the whole file in one pass. The BoreHole copy constructor builds a deep copy with
 * fresh list entries. BoreHole and FluidLoss implement IComparable so that List.Sort can order
 * them by borehole id and by depth.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml
{
    /// <summary>
    /// The root element name must match BoreHolesXMLData exactly when reading.
    /// </summary>
    [Serializable()]
    [XmlRoot("BoreHolesXMLData")]
    public class BoreHolesXMLData
    {
        #region Properties
        /// <summary>
        /// Each borehole appears as a repeated BoreHole element directly under the root.
        /// </summary>
        [XmlElement("BoreHole")]
        public List<BoreHole> BoreHoles = new List<BoreHole>();
        #endregion Properties

        #region Public Methods
        /// <summary>
        /// Serializes the whole borehole XML file given an object representation
        /// </summary>
        /// <param name="boreHolesXMLData"></param>
        /// <param name="boreHolesXmlFilePath"></param>
        public static void SerializeBoreHolesXMLFile(BoreHolesXMLData boreHolesXMLData, string boreHolesXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(BoreHolesXMLData));

            // Overwrites any existing file at the path; the using block flushes and closes the
            // writer even if Serialize throws.
            using (TextWriter textWriter = new StreamWriter(boreHolesXmlFilePath))
            {
                serializer.Serialize(textWriter, boreHolesXMLData);
            }
        }

        /// <summary>
        /// Deserializes the whole borehole XML file, given the path
        /// </summary>
        /// <param name="boreHolesXmlFilePath"></param>
        /// <returns></returns>
        public static BoreHolesXMLData DeserializeBoreHolesXMLFile(string boreHolesXmlFilePath)
        {
            BoreHolesXMLData boreHolesXMLData = null;

            XmlSerializer serializer = new XmlSerializer(typeof(BoreHolesXMLData));

            // A missing file raises FileNotFoundException; malformed XML surfaces as
            // InvalidOperationException from Deserialize.
            using (FileStream fileStream = new FileStream(boreHolesXmlFilePath, FileMode.Open))
            {
                boreHolesXMLData = (BoreHolesXMLData)serializer.Deserialize(fileStream);
            }

            return boreHolesXMLData;
        }
        #endregion Public Methods
    }

    #region BoreHoles Xml file classes
    /// <summary>
    /// Identifying values such as date, station and offset are kept as unparsed strings in XML
    /// attributes, so no format is checked on read.
    /// </summary>
    [Serializable()]
    public class BoreHole : IComparable<BoreHole>
    {
        #region Properties
        [XmlAttribute("BoreholeId")]
        public string BoreholeId {get; set;} = string.Empty;

        [XmlAttribute("Type")]
        public string Type { get; set; } = string.Empty;

        [XmlAttribute("BoringDate")]
        public string BoringDate { get; set; } = string.Empty;

        [XmlAttribute("Alignment")]
        public string Alignment { get; set; } = string.Empty;

        [XmlAttribute("Station")]
        public string Station { get; set; } = string.Empty;

        [XmlAttribute("Offset")]
        public string Offset { get; set; } = string.Empty;

        [XmlElement("Description")]
        public BoreHoleDescription Description { get; set; } = new BoreHoleDescription();

        [XmlElement("Location")]
        public BoreHoleLocation Location { get; set; } = new BoreHoleLocation();

        /// <summary>
        /// These four lists have no XmlElement attribute, so XmlSerializer writes each one inside a
        /// wrapper named after the property, for example FluidLosses containing FluidLoss items.
        /// </summary>
        public List<FluidLoss> FluidLosses {get; set;} = new List<FluidLoss>();

        public List<BlowCount> BlowCounts { get; set; } = new List<BlowCount>();

        public List<Stratum> Strata { get; set; } = new List<Stratum>();

        public List<LabTest> LabTests { get; set; } = new List<LabTest>();

        #endregion Properties

        #region Utility Methods
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor, and because a copy constructor
        /// is declared, this one has to be written out explicitly.
        /// </summary>
        public BoreHole()
        {

        }
        /// <summary>
        /// Field initializers run before the body, so Description, Location and the lists already
        /// exist when the copy fills them in. The source borehole and its Description, Location and
        /// lists must not be null, or the copy throws NullReferenceException.
        /// </summary>
        public BoreHole(BoreHole borehole)
        {
            CopyBoreholeData(borehole);
        }
        //Duplicate Settings
        private void CopyBoreholeData(BoreHole borehole)
        {
            
            //general
            this.BoreholeId = borehole.BoreholeId;
            this.Type = borehole.Type;
            this.BoringDate = borehole.BoringDate;
            this.Alignment = borehole.Alignment;
            this.Station = borehole.Station;
            this.Offset = borehole.Offset;

            //copy description
            this.Description.Driller = borehole.Description.Driller;
            this.Description.Hammer = borehole.Description.Hammer;
            this.Description.Rig = borehole.Description.Rig;
            this.Description.GroutQuantity = borehole.Description.GroutQuantity;
            this.Description.CasingLength = borehole.Description.CasingLength;
            this.Description.WaterElevationType = borehole.Description.WaterElevationType;
            this.Description.ZeroHourWaterDepth = borehole.Description.ZeroHourWaterDepth;
            this.Description.ZeroHourWaterDate = borehole.Description.ZeroHourWaterDate;
            this.Description.TwentyFourWaterDepth = borehole.Description.TwentyFourWaterDepth;
            this.Description.TwentyFourWaterDate = borehole.Description.TwentyFourWaterDate;
            this.Description.SeasonHiWaterDepth = borehole.Description.SeasonHiWaterDepth;
            this.Description.SeasonHiWaterDate = borehole.Description.SeasonHiWaterDate;
            this.Description.ArtesianDepth = borehole.Description.ArtesianDepth;
            this.Description.ArtesianHead = borehole.Description.ArtesianHead;
            // Each label is recreated rather than shared, so editing a label on the copy leaves
            // the source borehole unchanged.
            foreach (BoreHoleCustomLabel label in borehole.Description.CustomLabels)
            {
                this.Description.CustomLabels.Add(new BoreHoleCustomLabel { Label = label.Label, Value = label.Value });
            }

            // copy the location
            this.Location.Elevation = borehole.Location.Elevation;
            this.Location.StatePlaneZone = borehole.Location.StatePlaneZone;
            this.Location.VerticalDatum = borehole.Location.VerticalDatum;
            this.Location.Easting = borehole.Location.Easting;
            this.Location.Northing = borehole.Location.Northing;
            this.Location.Latitude = borehole.Location.Latitude;
            this.Location.Longitude = borehole.Location.Longitude;

            //copy the fluid losses
            foreach (FluidLoss loss in borehole.FluidLosses)
            {
                // New FluidLoss objects are created so that the copy and the source never share
                // list entries.
                FluidLoss fluidLoss = new FluidLoss();
                fluidLoss.Depth = loss.Depth;
                fluidLoss.Percentage = loss.Percentage;
                this.FluidLosses.Add(fluidLoss);
            }

            //copy the blow counts
            foreach (BlowCount blow in borehole.BlowCounts)
            {
                BlowCount blowCount = new BlowCount();
                blowCount.Depth = blow.Depth;
                blowCount.Count = blow.Count;
                this.BlowCounts.Add(blowCount);
            }

            //copy the strata
            foreach (Stratum strata in borehole.Strata)
            {
                // Only the members assigned here carry over to the copy; a member added to Stratum
                // must also be copied here, or it keeps its default value.
                Stratum stratum = new Stratum();
                stratum.StratumId = strata.StratumId;
                stratum.Depth = strata.Depth;
                stratum.ElevationType = strata.ElevationType;
                stratum.SoilPattern = strata.SoilPattern;
                stratum.SoilDescription = strata.SoilDescription;
                stratum.USCS = strata.USCS;
                stratum.AASHTO = strata.AASHTO;

                this.Strata.Add(stratum);
            }

            foreach (LabTest labTest in borehole.LabTests)
            {
                // Adding labels below requires a freshly constructed LabTest to start with a
                // non-null CustomLabels list.
                LabTest labtest = new LabTest();
                labtest.StartDepth = labTest.StartDepth;
                labtest.EndDepth = labTest.EndDepth;
                labtest.SampleType = labTest.SampleType;
                labtest.SampleNumber = labTest.SampleNumber;
                labtest.Sample1 = labTest.Sample1;
                labtest.Sample2 = labTest.Sample2;
                labtest.Sample3 = labTest.Sample3;
                labtest.Sample4 = labTest.Sample4;
                labtest.Sample5 = labTest.Sample5;
                labtest.Sample6 = labTest.Sample6;
                labtest.Sample7 = labTest.Sample7;
                foreach (BoreHoleCustomLabel label in labTest.CustomLabels)
                {
                    labtest.CustomLabels.Add(new BoreHoleCustomLabel { Label = label.Label, Value = label.Value });
                }

                this.LabTests.Add(labtest);
            }
        }

        /// <summary>
        /// Compares bore holes by their borehole id
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        public int CompareTo(BoreHole b)
        {
            // The string comparison is culture-sensitive, not numeric: "B-10" sorts before "B-2"
            // because '1' comes before '2'. A null BoreholeId on this instance, or a null
            // argument, throws NullReferenceException.
            return this.BoreholeId.CompareTo(b.BoreholeId);
        }
        #endregion Utility Methods
    }

    [Serializable()]
    public class FluidLoss : IComparable<FluidLoss>
    {
        #region Utility Methods

        /// <summary>
        /// Compares fluid losses by their depth
        /// </summary>
        /// <param name="b"></param>
        /// <returns></returns>
        public int CompareTo(FluidLoss b)
        {
            // Gives a numeric ascending order, for example depth 2.5 before 10.0, unlike the text
            // ordering used for boreholes.
            return this.Depth.CompareTo(b.Depth);
        }
        #endregion Utility Methods

        #region Properties
        /// <summary>
        /// Doubles are written as attributes in invariant format, so a value such as 12.5 always
        /// uses a period; text that cannot be parsed makes deserialization fail.
        /// </summary>
        [XmlAttribute("Depth")]
        public double Depth {get; set;} = 0.0D;

        [XmlAttribute("Percentage")]
        public double Percentage { get; set; } = 0.0D;


        #endregion Properties
    }

    [Serializable()]
    public class BoreHoleDescription
    {
        #region Properties
        /// <summary>
        /// Every description value, including depths and dates, is kept as free text, and an
        /// element absent from the file leaves its value as an empty string.
        /// </summary>
        [XmlElement("Driller")]
        public string Driller { get; set; } = string.Empty;

        [XmlElement("Hammer")]
        public string Hammer { get; set; } = string.Empty;

        [XmlElement("Rig")]
        public string Rig { get; set; } = string.Empty;

        [XmlElement("GroutQuantity")]
        public string GroutQuantity { get; set; } = string.Empty;

        [XmlElement("CasingLength")]
        public string CasingLength { get; set; } = string.Empty;

        [XmlElement("WaterElevationType")]
        public string WaterElevationType { get; set; } = string.Empty;

        [XmlElement("ZeroHourWaterDepth")]
        public string ZeroHourWaterDepth { get; set; } = string.Empty;

        [XmlElement("ZeroHourWaterDate")]
        public string ZeroHourWaterDate { get; set; } = string.Empty;

        [XmlElement("TwentyFourWaterDepth")]
        public string TwentyFourWaterDepth { get; set; } = string.Empty;

        [XmlElement("TwentyFourWaterDate")]
        public string TwentyFourWaterDate { get; set; } = string.Empty;

        [XmlElement("SeasonHiWaterDepth")]
        public string SeasonHiWaterDepth { get; set; } = string.Empty;

        [XmlElement("SeasonHiWaterDate")]
        public string SeasonHiWaterDate { get; set; } = string.Empty;

        [XmlElement("ArtesianDepth")]
        public string ArtesianDepth { get; set; } = string.Empty;

        [XmlElement("ArtesianHead")]
        public string ArtesianHead { get; set; } = string.Empty;

        /// <summary>
        /// XmlElement on a list removes the wrapper, so each label becomes its own repeated
        /// CustomLabels element inside Description.
        /// </summary>
        [XmlElement("CustomLabels")]
        public List<BoreHoleCustomLabel> CustomLabels { get; set; } = new List<BoreHoleCustomLabel>();
        #endregion Properties
    }
    #endregion BoreHoles Xml file classes
}
