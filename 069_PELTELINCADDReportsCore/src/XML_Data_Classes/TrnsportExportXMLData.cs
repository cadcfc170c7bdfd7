/*
 * Reads an exported InfrastructureProject XML file into objects. DeserializeTrnsportExportXML
 * opens the file and has XmlSerializer fill in the project overview, unit system, spec book
 * version and pay item groups. The root lives in the infra namespace, the overview fields in the
 * COS namespace, and the other children in no namespace.
 */
using System.Xml.Schema;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Core.XML_Data_Classes
{
    [XmlRoot("InfrastructureProject", Namespace = "http://www.aecxml.org/schemas/infra/v33-20020509")]
    public class TrnsportExportXMLData
    {
        [XmlElement("ProjectOverview", Form = XmlSchemaForm.Unqualified)]
        public Overview Overview { get; set; }
        [XmlElement("DefaultUnitSystem", Form = XmlSchemaForm.Unqualified)]
        public string Unit { get; set; } = "";
        [XmlElement("SpecBookVersion", Form = XmlSchemaForm.Unqualified)]
        public string Version { get; set; } = "";
        [XmlElement("PayItemGroup", Form = XmlSchemaForm.Unqualified)]
        public Group[] Group { get; set; }

        /// <summary>
        /// Opens an existing file and deserializes it in one pass. FileMode.Open throws if the file
        /// is missing, and XmlSerializer throws InvalidOperationException if the XML does not match
        /// this shape. The using block closes the stream before the result is returned.
        /// </summary>
        public static TrnsportExportXMLData DeserializeTrnsportExportXML(string trnsportExportXmlFilePath)
        {
            TrnsportExportXMLData? trnsportExportXMLData = null;
            var xmlSer = new XmlSerializer(typeof(TrnsportExportXMLData));
            using (var fileStream = new FileStream(trnsportExportXmlFilePath, FileMode.Open))
            {
                trnsportExportXMLData = (TrnsportExportXMLData?)xmlSer.Deserialize(fileStream);
            }
            return trnsportExportXMLData;
        }
    }
    public class Overview
    {
        [XmlElement("ProjectName", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Name { get; set; } = "";
        [XmlElement("ProjectNumber", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Number { get; set; } = "";
        [XmlElement("Description", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Desc { get; set; } = "";
    }
    public class Group
    {
        [XmlAttribute("groupId", Form = XmlSchemaForm.Unqualified)]
        public string Id { get; set; } = "";
        [XmlElement("Description", Form = XmlSchemaForm.Unqualified)]
        public string Desc { get; set; } = "";
    }
}
