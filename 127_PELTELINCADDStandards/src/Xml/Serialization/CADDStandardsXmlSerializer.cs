namespace PELTELIN.CADD.Standards.Xml.Serialization
{
    using System.IO;
    using System.Xml.Serialization;

    using PELTELIN.CADD.Standards.Xml.Data;

    /// <summary>
    /// This serializing class handles the creation of a standards signing XML file
    /// as well as its deserialization.
    /// </summary>
    public class CADDStandardsXmlSerializer
    {
        /// <summary>
        /// This method serializes a standards signing XML file from the 
        /// CADDStandardsData object to the file path specified.
        /// </summary>
        /// <param name="standardsXmlData">
        /// The file path for the standards signing data input.
        /// </param>
        /// <param name="outputFilePath">
        /// The file path for serialization.
        /// </param>
        public void SerializeStandardsXmlFile(CADDStandardsXmlData standardsXmlData, string outputFilePath)
        {
            // XmlSerializer builds serialization code for the type on each call, and that cost is
            // paid every time.
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsXmlData));
            
            // StreamWriter creates or overwrites the file with UTF-8 text; a missing directory
            // throws. The using block closes the file even if serialization fails.
            using (TextWriter textWriter = new StreamWriter(outputFilePath))
            {
                // Serializes the standards signing data object using text writer.
                serializer.Serialize(textWriter, standardsXmlData);
            }
        }

        /// <summary>
        /// This method deserializes the standards signing XML file to
        /// a CADDStandardsData object.
        /// </summary>
        /// <param name="standardsXmlFilePath">
        /// The file path for the standards signing data input.
        /// </param>
        /// <returns>
        /// Returns a CADDStandardsData object based on the standards file passed.
        /// </returns>
        public CADDStandardsXmlData DeserializeStandardsXmlFile(string standardsXmlFilePath)
        {
            // The serializer is created before the existence check, so its cost is paid even when
            // no file is found.
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsXmlData));
            CADDStandardsXmlData standardsData = null;
            FileInfo checkFileInfo = new FileInfo(standardsXmlFilePath);
            // A missing file returns null rather than throwing, so callers must check for null.
            if (checkFileInfo.Exists)
            {
                // FileShare.Read lets other readers open the file at the same time, but writers
                // are blocked while it is read.
                using (FileStream textReader = new FileStream(standardsXmlFilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    // De-serializes the standards signing text into an standards signing data object using the text reader.
                    standardsData = (CADDStandardsXmlData)serializer.Deserialize(textReader);
                }
            }

            // A malformed document throws InvalidOperationException from Deserialize and is not
            // caught here.
            return standardsData;
        }

        /// <summary>
        /// This method serializes a standards lookup XML file from the 
        /// CADDStandardsLookupXmlData object to the file path specified.
        /// </summary>
        /// <param name="standardsLookupXmlData">
        /// The file path for the CADDStandardsLookupXmlData input.
        /// </param>
        /// <param name="outputFilePath">
        /// The file path for serialization.
        /// </param>
        /// 
        public void SerializeStandardsLookupXmlFile(CADDStandardsLookupXmlData standardsLookupXmlData, string outputFilePath)
        {
            // The output file is overwritten if it already exists.
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));

            // The writer is disposed even when Serialize throws, so a failed write can leave a
            // partly written file.
            using (TextWriter textWriter = new StreamWriter(outputFilePath))
            {
                // Serializes the standards lookup creation data object using text writer.
                serializer.Serialize(textWriter, standardsLookupXmlData);
            }
        }

        /// <summary>
        /// This method deserializes the standards signing XML file to a
        /// CADDStandardsLookupXmlData.
        /// </summary>
        /// <param name="standardsLookupXmlFilePath">
        /// The file path for the standards lookup data input.
        /// </param>
        /// <returns>
        /// Return a CADDStandardsLookupXmlData object based on the standards file passed.
        /// </returns>
        public CADDStandardsLookupXmlData DeserializeStandardsLookupXmlFile(string standardsLookupXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));
            CADDStandardsLookupXmlData standardsLookupData = null;
            // Unlike DeserializeStandardsXmlFile, there is no existence check, so a missing file
            // throws FileNotFoundException. With no FileShare argument, FileStream uses its
            // default read sharing.
            using (FileStream textReader = new FileStream(standardsLookupXmlFilePath, FileMode.Open, FileAccess.Read))
            {
                // De-serializes the standards lookup text into a standards lookup data object using the text reader.
                standardsLookupData = (CADDStandardsLookupXmlData)serializer.Deserialize(textReader);
            }

            // This is never null on success; a malformed document throws InvalidOperationException
            // instead.
            return standardsLookupData;
        }
    }
}
