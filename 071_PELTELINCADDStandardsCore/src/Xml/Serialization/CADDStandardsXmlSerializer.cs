/*
 * Wraps XmlSerializer to write and read two document types, CADDStandardsXmlData and
 * CADDStandardsLookupXmlData, to and from files. Each call builds its own serializer and holds no
 * state, and a using block closes the stream even when serialization throws.
 */
using System.IO;
using System.Xml.Serialization;
using PELTELIN.CADD.Standards.Core.Xml.Data;

namespace PELTELIN.CADD.Standards.Core.Xml.Serialization
{
    public class CADDStandardsXmlSerializer
    {
        public void SerializeStandardsXmlFile(CADDStandardsXmlData standardsXmlData, string outputFilePath)
        {
            XmlSerializer xmlSer = new XmlSerializer(typeof(CADDStandardsXmlData));
            // StreamWriter creates the file or overwrites an existing one, writing UTF-8; if
            // Serialize throws, a partly written file is left behind.
            using (TextWriter writer = new StreamWriter(outputFilePath))
            {
                xmlSer.Serialize(writer, standardsXmlData);
            }
        }

        public CADDStandardsXmlData DeserializeStandardsXmlFile(string standardsXmlFilePath)
        {
            XmlSerializer xmlSer = new XmlSerializer(typeof(CADDStandardsXmlData));
            CADDStandardsXmlData standardsXmlData = null;
            var standardsXmlFile = new FileInfo(standardsXmlFilePath);
            // A missing file returns null instead of throwing, so callers must check for null; a
            // file that exists but is malformed still throws InvalidOperationException.
            if (standardsXmlFile.Exists)
            {
                using (FileStream fileStrem = new FileStream(standardsXmlFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    standardsXmlData = (CADDStandardsXmlData)xmlSer.Deserialize(fileStrem);
                }
            }
            return standardsXmlData;
        }

        public void SerializeStandardsLookupXmlFile(CADDStandardsLookupXmlData standardsLookupXmlData, string outputFilePath)
        {
            XmlSerializer xmlSer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));
            using (TextWriter writer = new StreamWriter(outputFilePath))
            {
                xmlSer.Serialize(writer, standardsLookupXmlData);
            }
        }

        public CADDStandardsLookupXmlData DeserializeStandardsLookupXmlFile(string standardsLookupXmlFilePath)
        {
            XmlSerializer xmlSer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));
            CADDStandardsLookupXmlData standardsLookupXmlData;

            // No existence check here, so a missing file throws FileNotFoundException; this
            // constructor shares the file for reading by default, matching the explicit
            // FileShare.Read above.
            using (FileStream fileStrem = new FileStream(standardsLookupXmlFilePath, FileMode.Open, FileAccess.Read))
            {
                standardsLookupXmlData = (CADDStandardsLookupXmlData) xmlSer.Deserialize(fileStrem);
            }

            return standardsLookupXmlData;
        }
    }
}
