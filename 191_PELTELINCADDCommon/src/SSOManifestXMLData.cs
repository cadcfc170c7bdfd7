/*
 * Shapes the SSO manifest for XmlSerializer: an SSOManifest root with ProjectKey, SoftwareVersion
 * and CreateDateTime attributes, and a ForeignSheets element listing one ForeignSheet per sheet. A
 * new instance stamps this assembly's version and the local creation time, and reading a file
 * replaces them with the stored attribute values. Each ForeignSheet records a file path, its
 * create and modified times, and the component and sheet details that describe it.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Reflection;

namespace PELTELIN.CADD.Common
{

    /// <summary>
    /// Serializable marks these types for runtime serializers; XmlSerializer relies on XmlRoot and
    /// the member attributes instead.
    /// </summary>
    [Serializable]
    [XmlRoot("SSOManifest")]
    public class SSOManifestXMLData
    {
        [Serializable]
        public class ForeignSheetsXMLData
        {
            private List<ForeignSheetXMLData> foreignSheetsList = new List<ForeignSheetXMLData>();
            /// <summary>
            /// Each entry is written as a repeated ForeignSheet element inside ForeignSheets.
            /// </summary>
            [XmlElement("ForeignSheet")]
            public List<ForeignSheetXMLData> ForeignSheetsList
            {
                get { return foreignSheetsList; }
                set { foreignSheetsList = value; }
            }
        }

        [Serializable]
        public class ForeignSheetXMLData
        {
            /// <summary>
            /// The text fields start as a single space, not null, so every element is written even
            /// when nothing was set.
            /// </summary>
            private string filePath = " ";
            /// <summary>
            /// new DateTime() is DateTime.MinValue, which is what an unset date serializes as.
            /// </summary>
            private DateTime createDate = new DateTime();
            private DateTime modifiedDate = new DateTime();
            private string componentRefId = " ";
            private string componentName = " ";
            private string sheetNumber = " ";
            private string sheetTitle = " ";
            private string sheetName = " ";
            private string sheetDescription = " ";
            private string county = " ";
            private string roadNumber = " ";

            [XmlElement("FilePath")]
            public string FilePath
            {
                get { return filePath; }
                set { filePath = value; }
            }
            [XmlElement("CreateDate")]
            public DateTime CreateDate
            {
                get { return createDate; }
                set { createDate = value; }
            }
            [XmlElement("ModifiedDate")]
            public DateTime ModifiedDate
            {
                get { return modifiedDate; }
                set { modifiedDate = value; }
            }
            [XmlElement("ComponentRefId")]
            public string ComponentRefId
            {
                get { return componentRefId; }
                set { componentRefId = value; }
            }
            [XmlElement("ComponentName")]
            public string ComponentName
            {
                get { return componentName; }
                set { componentName = value; }
            }
            [XmlElement("SheetNumber")]
            public string SheetNumber
            {
                get { return sheetNumber; }
                set { sheetNumber = value; }
            }
            [XmlElement("SheetTitle")]
            public string SheetTitle
            {
                get { return sheetTitle; }
                set { sheetTitle = value; }
            }
            [XmlElement("SheetName")]
            public string SheetName
            {
                get { return sheetName; }
                set { sheetName = value; }
            }
            [XmlElement("SheetDescription")]
            public string SheetDescription
            {
                get { return sheetDescription; }
                set { sheetDescription = value; }
            }
            [XmlElement("County")]
            public string County
            {
                get { return county; }
                set { county = value; }
            }
            [XmlElement("RoadNumber")]
            public string RoadNumber
            {
                get { return roadNumber; }
                set { roadNumber = value; }
            }
        }

        private string projectKey = "";
        
        [XmlAttribute]
        public string ProjectKey
        {
            get { return projectKey; }
            set { projectKey = value; }
        }
        /// <summary>
        /// Taken from this assembly's version each time an instance is built.
        /// </summary>
        private string softwareVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

        [XmlAttribute]
        public string SoftwareVersion
        {
            get { return softwareVersion; }
            set { softwareVersion = value; }
        }
        /// <summary>
        /// The "o" format gives round-trip ISO 8601 text with fractional seconds and the local
        /// offset, captured when the instance is constructed.
        /// </summary>
        private string createDateTime = DateTime.Now.ToString("o");

         
       [XmlAttribute]
        public string CreateDateTime
        {
            get { return createDateTime; }
            // The incoming value is kept, so reading a file restores the stored time.
            set { createDateTime = value; }
        }


        /// <summary>
        /// ForeignSheets is created up front, so its element is written even when no sheets were
        /// added.
        /// </summary>
        private ForeignSheetsXMLData foreignSheets = new ForeignSheetsXMLData();
        [XmlElement("ForeignSheets")]
        public ForeignSheetsXMLData ForeignSheets
        {
            get { return foreignSheets; }
            set { foreignSheets = value; }
        }
    }
}
