/*
 * Holds two paths, a project directory and a project properties XML file, and saves them to or
 * loads them from an XML file through XmlSerializer.
 */
#region Using Directives

using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

#endregion

namespace PELTELIN.CADD.Common.Xml
{
    [Serializable]
    [XmlRoot("NewProjectLocationInfo")]
    public class NewProjectLocationInfo
    {
        [XmlElement]
        public string ProjectDirectoryPath { get; set; } = "";

        [XmlElement]
        public string ProjectPropertiesXmlFilePath { get; set; } = "";

        // Deserialize NewProjectLocationInfo Xml file to object
        public static NewProjectLocationInfo DeserializeNewProjectLocationInfo(string newProjectLocationInfoFilePath)
        {
            NewProjectLocationInfo newProjectLocationInfo = null;

            XmlSerializer serializer = new XmlSerializer(typeof(NewProjectLocationInfo));

            // FileMode.Open requires the file to exist, otherwise the constructor throws; DTDs are
            // skipped and no resolver is set, so no external references are fetched while parsing.
            using (FileStream fileStream = new FileStream(newProjectLocationInfoFilePath, FileMode.Open))
            using (XmlReader xmlReader = XmlReader.Create(fileStream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null }))
            {
                newProjectLocationInfo = (NewProjectLocationInfo)serializer.Deserialize(xmlReader);
            }

            return newProjectLocationInfo;
        }

        // Serialize NewProjectLocationInfo object to xml file
        public static void SerializeProjectPropertiesXMLFile(NewProjectLocationInfo newProjectLocationInfo, string newProjectLocationInfoFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(NewProjectLocationInfo));

            // StreamWriter creates the file or replaces an existing one's content, writing UTF-8;
            // the writer is disposed before returning, so the file is complete afterwards.
            using (TextWriter writer = new StreamWriter(newProjectLocationInfoFilePath))
            {
                serializer.Serialize(writer, newProjectLocationInfo);
            }
        }
    }
}
