using System.Linq;

using System.IO;
using System.Xml;
using System.Xml.Serialization;
using PELTELIN.CADD.Standards.Xml.Data;

namespace PELTELIN.CADD.Standards.Xml.Serialization
{
    /// <summary>
    /// This class is used to serialize a CADDStandardsXmlData instance to a PELTELIN Standards Xml file and to deserialize a
    /// PELTELIN Standards Xml file to a CADDStandardsXmlData instance.
    /// </summary>
    public class CADDStandardsXmlSerializer
    {
        /// <summary>
        /// The function serializes a CADDStandardsXmlData instance and saves it to the Xml file location set by the output file path.
        /// </summary>
        /// <param name="standardsXmlData">CADDStandardsXmlData instance from standards lookup database</param>
        /// <param name="outputFilePath">The file location of the standards Xml file</param>
        public void SerializeStandardsXmlFile(CADDStandardsXmlData standardsXmlData, string outputFilePath)
        {
            // The serializer is built on every call; it handles only CADDStandardsXmlData and the
            // types that class exposes publicly.
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsXmlData));

            // StreamWriter creates the file or overwrites an existing one, and disposing it
            // flushes the text; a failed Serialize can leave a partly written file.
            using (TextWriter textWriter = new StreamWriter(outputFilePath))
            {
                serializer.Serialize(textWriter, standardsXmlData);
            }
        }

        /// <summary>
        /// The function deserializes a PELTELIN Standards Xml file and returns a CADDStandardsXmlData instance.
        /// </summary>
        /// <param name="standardsXmlFilePath">The Xml input file path</param>
        /// <returns>The DeSerialized PELTELIN Xml data instance</returns>
        public CADDStandardsXmlData DeserializeStandardsXmlFile(string standardsXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsXmlData));
            CADDStandardsXmlData standardsXmlData = null;

            // A missing file is not an error here; the method returns null, so callers must check
            // for null before using the result.
            if(new FileInfo(standardsXmlFilePath).Exists)
            {
                // FileShare.Read lets other readers keep the standards file open while it loads,
                // but a writer holding it open makes this throw.
                using (FileStream fileStream = new FileStream(standardsXmlFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    // Malformed or mismatched XML makes Deserialize throw
                    // InvalidOperationException, and the stream is still closed by the using
                    // block.
                    standardsXmlData = (CADDStandardsXmlData)serializer.Deserialize(fileStream);
                }
            }

            return standardsXmlData;
        }

        /// <summary>
        /// The function serializes a CADDStandardsLookupXmlData instance and saves it to the Xml file location set by the output file path.
        /// </summary>
        /// <param name="standardsLookupXmlData">CADDStandardsLookupXmlData instance from standards lookup database</param>
        /// <param name="outputFilePath">The file location of the standards lookup Xml file</param>
        public void SerializeStandardsLookupXmlFile(
            CADDStandardsLookupXmlData standardsLookupXmlData, 
            string outputFilePath)
        {
            // Same pattern as the standards writer, but for the lookup data type, whose XML shape
            // is set by CADDStandardsLookupXmlData.
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));

            using (TextWriter textWriter = new StreamWriter(outputFilePath))
            {
                serializer.Serialize(textWriter, standardsLookupXmlData);
            }
        }

        /// <summary>
        /// The function deserializes a PELTELIN Standards Lookup Xml file and returns a CADDStandardsLookupXmlData instance.
        /// </summary>
        /// <param name="standardsLookupXmlFilePath">The Xml input file path</param>
        /// <returns>The DeSerialized PELTELIN Standards Lookup Xml data instance</returns>
        public CADDStandardsLookupXmlData DeserializeStandardsLookupXmlFile(string standardsLookupXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));
            CADDStandardsLookupXmlData standardsLookupXmlData = null;

            // Unlike the standards loader there is no existence check, so a missing lookup file
            // throws FileNotFoundException instead of returning null.
            using (FileStream fileStream = new FileStream(standardsLookupXmlFilePath, FileMode.Open, FileAccess.Read))
            {
                standardsLookupXmlData = 
                    (CADDStandardsLookupXmlData)serializer.Deserialize(fileStream);
            }

            return standardsLookupXmlData;
        }
    }
}
