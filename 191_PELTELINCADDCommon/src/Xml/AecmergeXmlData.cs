/*
 * Reads and writes a pay item reference XML file whose root element is PayItemReference. Each
 * PayItem carries an ID, text fields, a unit of measure with a units attribute, and a list of
 * name/value Adhoc entries. The two static methods build an XmlSerializer for the root type on
 * every call and stream straight to or from a file path. Field initializers supply empty strings
 * and empty lists, so members absent from a file come back as empty values rather than null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common.Xml
{
    /// <summary>
    /// The root element must be named PayItemReference; a document with any other root makes
    /// Deserialize throw InvalidOperationException.
    /// </summary>
    [Serializable()]
    [XmlRoot("PayItemReference")]
    public class AecmergeXmlData
    {
        #region Properties
        /// <summary>
        /// With XmlElement on the list, each pay item is written as a repeated PayItem element
        /// directly under the root, with no wrapping element.
        /// </summary>
        [XmlElement("PayItem", Order = 1)]
        public List<PayItemData> PayItems = new List<PayItemData>();
        #endregion Properties

        #region Old code
        /// <summary>
        /// Ser. the Aecmerge xml data 
        /// </summary>
        /// <param name="aecmergeXmlData"></param>
        /// <param name="filePath"></param>
        public static void SerializeAecmergeXmlFile(AecmergeXmlData aecmergeXmlData, string filePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(AecmergeXmlData));

            // StreamWriter creates the file or overwrites an existing one, and disposing it in the
            // using block flushes the XML to disk.
            using (TextWriter textWriter = new StreamWriter(filePath))
            {
                serializer.Serialize(textWriter, aecmergeXmlData);
            }
        }

        /// <summary>
        /// Deser. the aecmerge xml file
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        public static AecmergeXmlData DeserializeAecmergeXmlFile(string filePath)
        {
            AecmergeXmlData aecmergeXmlData = null; 
            
            XmlSerializer serializer = new XmlSerializer(typeof(AecmergeXmlData));

            // FileMode.Open throws FileNotFoundException when the path does not exist instead of
            // creating an empty file.
            using (FileStream fileStream = new FileStream(filePath, FileMode.Open))
            {
                aecmergeXmlData = (AecmergeXmlData)serializer.Deserialize(fileStream);
            }

            return aecmergeXmlData;
        }
        #endregion Old code
    }

    #region Aecmerge Xml file classes
    [Serializable()]
    public class PayItemData
    {
        #region Properties
        /// <summary>
        /// The Order values (2 to 10) fix the sequence of child elements within each PayItem, both
        /// when writing and when reading.
        /// </summary>
        [XmlElement("PayItemID", Order = 2)]
        public PayItemID PayItemID { get; set; } = new PayItemID();

        [XmlElement("GroupId", Order = 3)]
        public string GroupId { get; set; } = string.Empty;

        [XmlElement("SpecBookVersion", Order = 4)]
        public string SpecBookVersion { get; set; } = string.Empty;

        [XmlElement("PayItemDescription", Order = 5)]
        public string PayItemDescription { get; set; } = string.Empty;

        /// <summary>
        /// This is a public field rather than a property; XmlSerializer handles both, so it is
        /// still written as a UnitOfMeasure element.
        /// </summary>
        [XmlElement("UnitOfMeasure", Order = 6)]
        public UnitOfMeasure UnitOfMeasure = new UnitOfMeasure();

        [XmlElement("ComputeMethod", Order = 7)]
        public string ComputeMethod {get; set; } = string.Empty;

        [XmlElement("ComputeMethod3D", Order = 8)]
        public string ComputeMethod3D { get; set; } = string.Empty;

        [XmlElement("ComputeMethodDescription", Order = 9)]
        public string ComputeMethodDescription {get; set; } = string.Empty;
        
        /// <summary>
        /// Written as one Adhocs element that wraps the repeated Adhoc children declared in the
        /// Adhocs class.
        /// </summary>
        [XmlElement("Adhocs", Order = 10)]
        public Adhocs Adhocs = new Adhocs();
        #endregion Properties
    }

    [Serializable()]
    public class PayItemID
    {
        #region Properties
        [XmlElement("ID")]
        public string ID = "";

        [XmlElement("Type")]
        public string Type = "";
        #endregion Properties
    }

    [Serializable()]
    public class UnitOfMeasure
    {
        #region Properties
        /// <summary>
        /// Stored as a units attribute, for example &lt;UnitOfMeasure units="LF" /&gt;, rather than
        /// as element text.
        /// </summary>
        [XmlAttribute("units")]
        public string Units { get; set; } = string.Empty;
        #endregion Properties
    }

    [Serializable()]
    public class Adhocs
    {
        #region Properties
        [XmlElement("Adhoc")]
        public List<Adhoc> AdhocList = new List<Adhoc>();
        #endregion Properties
    }

    [Serializable()]
    public class Adhoc
    {
        #region Properties
        [XmlAttribute("Name")]
        public string Name { get; set; } = string.Empty;

        [XmlAttribute("Value")]
        public string Value { get; set; } = string.Empty;
        #endregion Properties
    }
    #endregion Aecmerge Xml file classes
}
