/*
 * Maps an aecXML infrastructure project export onto classes that XmlSerializer reads: the project
 * overview, default unit system, spec book version and pay item groups.
 * DeserializeTrnsportExportXML loads a file into this model, and
 * TrnsportImportXmlData.LoadTrnsportImportXMLData later copies its values into an import document.
 */
using System;
using System.IO;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Xml.Data
{
    [XmlRootAttribute("InfrastructureProject", Namespace = "http://www.aecxml.org/schemas/infra/v33-20020509")]
    public class TrnsportExportXmlData
    {
        /// <summary>
        /// FileMode.Open throws FileNotFoundException for a missing file. Elements absent from the
        /// XML leave Overview and Group null and the strings empty.
        /// </summary>
        public static TrnsportExportXmlData DeserializeTrnsportExportXML(string trnsportExportXmlFilePath)
        {
            TrnsportExportXmlData trnsportExportXMLData = null;
            XmlSerializer serializer = new XmlSerializer(typeof(TrnsportExportXmlData));
            using (FileStream fileStream = new FileStream(trnsportExportXmlFilePath, FileMode.Open))
            {
                trnsportExportXMLData = (TrnsportExportXmlData)serializer.Deserialize(fileStream);
            }

            return trnsportExportXMLData;
        }

        [XmlElement("ProjectOverview", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Overview Overview { get; set; }

        [XmlElement("DefaultUnitSystem", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Unit { get; set; } = "";

        [XmlElement("SpecBookVersion", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Version { get; set; } = "";

        [XmlElement("PayItemGroup", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Group[] Group { get; set; }

    }

    public class Overview
    {
        /// <summary>
        /// These three children are read from the aec COS namespace, unlike the root's own
        /// children, which are unqualified.
        /// </summary>
        [XmlElement("ProjectName", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Name { get; set; } = "";

        [XmlElement("ProjectNumber", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Number { get; set; } = "";

        [XmlElement("Description", Namespace = "http://www.aecxml.org/schemas/COS/v90b-20001002")]
        public string Desc { get; set; } = "";
    }

    public class Group
    {
        [XmlAttribute("groupId", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Id { get; set; } = "";

        [XmlElement("Description", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Desc { get; set; } = "";
    }
}
