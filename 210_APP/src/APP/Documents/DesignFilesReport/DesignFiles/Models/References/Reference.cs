/*
 * One reference attachment as a serializable record: XmlSerializer writes slot, found and display
 * as attributes and the text fields as child elements.
 */
namespace APP.Documents.DesignFilesReport.DesignFiles.Models.References
{
    using System.Xml.Serialization;

    public class Reference
    {
        [XmlAttribute("slot")]
        public int Slot;
        [XmlAttribute("found")]
        public bool Found;
        [XmlAttribute("display")]
        public bool Display;
        [XmlElement("Name")]
        public string Name;
        [XmlElement("Model")]
        public string Model;
        [XmlElement("Logical")]
        public string Logical;
        [XmlElement("Description")]
        public string Description;
        [XmlElement("FilePath")]
        public string FilePath;
        [XmlElement("SavedFilePath")]
        public string SavedFilePath;
        /// <summary>
        /// The scale is stored as text rather than a number.
        /// </summary>
        [XmlElement("Scale")]
        public string Scale;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create instances on read.
        /// </summary>
        public Reference()
        {
        }
    }
}
