/*
 * Stores where a new project lives: its directory and the path of its properties XML file. That
 * pair is read or written as a NewProjectLocationInfo document.
 */
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Xml.Serialization;


namespace PELTELIN.CADD.Common.Xml.Data
{
    [Serializable]
    [XmlRoot("NewProjectLocationInfo")]
    public class NewProjectLocationInfoXmlData
    {
        /// <summary>
        /// An XmlElement with no name uses the property name as the element name.
        /// </summary>
        [XmlElement]
        public string ProjectDirectoryPath { get; set; } = "";
        [XmlElement]
        public string ProjectPropertiesXmlFilePath { get; set; } = "";

        #region Deserialize/Serialized Region
        public static NewProjectLocationInfoXmlData DeserializeNewProjectLocationInfoXmlData(string filePath)
        {
            //Deserialize
            NewProjectLocationInfoXmlData xmlData = null;
            XmlSerializer ser = new XmlSerializer(typeof(NewProjectLocationInfoXmlData));
            using (FileStream fs = new FileStream(filePath, FileMode.Open))
            {
                // Elements absent from the file leave the empty-string defaults in place, so the
                // result is never missing a value.
                xmlData = (NewProjectLocationInfoXmlData)ser.Deserialize(fs);
            }
            return xmlData;
        }
        public static void SerializeNewProjectLocationInfoXmlData(NewProjectLocationInfoXmlData newProjectLocationInfoXmlData, string filePath)
        {
            XmlSerializer ser = new XmlSerializer(typeof(NewProjectLocationInfoXmlData));
            using (TextWriter writer = new StreamWriter(filePath))
            {
                ser.Serialize(writer, newProjectLocationInfoXmlData);
            }
        }
        #endregion
    }
}
