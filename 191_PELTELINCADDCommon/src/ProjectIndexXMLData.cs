/*
 * Shapes the project index document for XmlSerializer: a PROJECT root with a PATH attribute and a
 * ManualSheetOrder flag, component metadata, and one FileSheetInfo element per drawing file. A new
 * instance is seeded with a fixed table of twelve components, ref_id 0 through 10 plus 99 for
 * Unknown, and names 0 as the primary component. Each FileSheetInfo pairs a file's discipline,
 * path, name, extension and size with a SheetInfo block of sheet number, ordering and plot file
 * values. The nested classes each map one element and hold no logic beyond get and set.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Common
{
    [XmlRoot("PROJECT")]
    public class ProjectIndexXMLData
    {
        public ProjectIndexXMLData()
        {
            // Each entry reuses the same local variable but gets a new ComponentData, so the
            // twelve list items are distinct objects. When a file containing ComponentMetadata is
            // read, XmlSerializer builds a new ComponentMetaData with an empty component list and
            // assigns it, so these seeded entries remain only when that element is absent.
            ComponentData componentData1 = new ComponentData();
            componentData1.Ref_id = "0";
            componentData1.Name = "Primary Component";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "1";
            componentData1.Name = "Roadway Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "2";
            componentData1.Name = "Signing and Pavement Marking Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "3";
            componentData1.Name = "Signalization Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "4";
            componentData1.Name = "Intelligent Transportation System (ITS) Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "5";
            componentData1.Name = "Lighting Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "6";
            componentData1.Name = "Landscape Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "7";
            componentData1.Name = "Architectural Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "8";
            componentData1.Name = "Structures Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "9";
            componentData1.Name = "Utility Joint Participation Agreement Plans";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            componentData1.Ref_id = "10";
            componentData1.Name = "Right of Way Maps";
            componentMetadata.Components.ComponentList.Add(componentData1);

            componentData1 = new ComponentData();
            // 99 is the catch-all Unknown entry, set apart from the run of 0 to 10.
            componentData1.Ref_id = "99";
            componentData1.Name = "Unknown";
            componentMetadata.Components.ComponentList.Add(componentData1);

        }

        private string projectRootDirectoryPath = "";
        /// <summary>
        /// Written as ManualSheetOrder="true" or "false"; being a value type it is always written,
        /// and a file without the attribute reads as false.
        /// </summary>
        private bool manualSheetOrder = false;
        private ComponentMetaData componentMetadata = new ComponentMetaData();
        private List<FileSheetInfoData> fileSheetInfoList = new List<FileSheetInfoData>();
        
        /// <summary>
        /// The path is stored and written exactly as given; no trimming or checking happens here.
        /// </summary>
        [XmlAttribute("PATH")]
        public string ProjectRootDirectoryPath
        {
            get { return projectRootDirectoryPath; }
            set { projectRootDirectoryPath = value; }
        }

        [XmlAttribute("ManualSheetOrder")]
        public bool ManualSheetOrder
        {
            get { return manualSheetOrder; }
            set { manualSheetOrder = value; }
        }

        [XmlElement("ComponentMetadata")]
        public ComponentMetaData ComponentMetadata
        {
            get { return componentMetadata; }
            set { componentMetadata = value; }
        }

        /// <summary>
        /// A list with XmlElement writes each entry as a FileSheetInfo element directly under
        /// PROJECT, with no wrapper.
        /// </summary>
        [XmlElement("FileSheetInfo")]
        public List<FileSheetInfoData> FileSheetInfo
        {
            get { return fileSheetInfoList; }
            set { fileSheetInfoList = value; }
        }

        public class ComponentMetaData
        {
            /// <summary>
            /// primary_component defaults to "0", the ref_id of the seeded Primary Component entry.
            /// </summary>
            private string primaryComponent = "0";
            private ComponentsData components = new ComponentsData();

            [XmlAttribute("primary_component")]
            public string PrimaryComponent
            {
                get { return primaryComponent; }
                set { primaryComponent = value; }
            }

            [XmlElement("Components")]
            public ComponentsData Components
            {
                get { return components; }
                set { components = value; }
            }

        }

        public class ComponentsData
        {
            private List<ComponentData> componentlist = new List<ComponentData>();
            
            /// <summary>
            /// Entries appear as repeated Component elements inside the Components element.
            /// </summary>
            [XmlElement("Component")]
            public List<ComponentData> ComponentList
            {
                get { return componentlist; }
                set { componentlist = value; }
            }
        }

        public class ComponentData
        {
            private string ref_id;
            private string name;

            [XmlAttribute("ref_id")]
            public string Ref_id
            {
                get { return ref_id; }
                set { ref_id = value; }
            }
            [XmlAttribute("name")]
            public string Name
            {
                get { return name; }
                set { name = value; }
            }
        }

        public class FileSheetInfoData
        {

            /// <summary>
            /// These strings start as null, and XmlSerializer leaves out an element whose string is
            /// null, so a sheet record carries only the elements that were set.
            /// </summary>
            private string discipline;
            private string filePath;
            private string fileName;
            private string fileExtension;
            /// <summary>
            /// FileSize is kept as text, so no unit or number format is enforced.
            /// </summary>
            private string fileSize;
            
            /// <summary>
            /// SheetInfo is created with each record, so every FileSheetInfo writes a SheetInfo
            /// element even when all of its values are null.
            /// </summary>
            private SheetInfoData sheetInfo = new SheetInfoData();

            [XmlElement("Discipline")]
            public string Discipline
            {
                get { return discipline; }
                set { discipline = value; }
            }

            [XmlElement("Path")]
            public string FilePath
            {
                get { return filePath; }
                set { filePath = value; }
            }

            [XmlElement("Name")]
            public string FileName
            {
                get { return fileName; }
                set { fileName = value; }
            }


            [XmlElement("Extension")]
            public string FileExtension
            {
                get { return fileExtension; }
                set { fileExtension = value; }
            }

            [XmlElement("FileSize")]
            public string FileSize
            {
                get { return fileSize; }
                set { fileSize = value; }
            }

            [XmlElement("SheetInfo")]
            public SheetInfoData SheetInfo
            {
                get { return sheetInfo; }
                set { sheetInfo = value; }
            }
        }

        /// <summary>
        /// Several element names differ from the property names: LegacyNumberOrder is NumberOrder,
        /// ComponentRefId is SheetOrder, SheetDescription is Complete, SortOrder is Override and
        /// PlotFilePath is Postscript. Files are matched on the element names, so renaming a
        /// property leaves the XML unchanged, but changing an XmlElement name means existing files
        /// no longer fill that property.
        /// </summary>
        public class SheetInfoData
        {
            private string sheetNumber;
            private string legacyNumberOrder;
            private string componentRefId;
            private string sheetDescription;
            private string sortOrder;
            private string plotFilePath;


            [XmlElement("Number")]
            public string SheetNumber
            {
                get { return sheetNumber; }
                set { sheetNumber = value; }
            }

            [XmlElement("NumberOrder")]
            public string LegacyNumberOrder
            {
                get { return legacyNumberOrder; }
                set { legacyNumberOrder = value; }
            }

            [XmlElement("SheetOrder")]
            public string ComponentRefId
            {
                get { return componentRefId; }
                set { componentRefId = value; }
            }

            [XmlElement("Complete")]
            public string SheetDescription
            {
                get { return sheetDescription; }
                set { sheetDescription = value; }
            }

            [XmlElement("Override")]
            public string SortOrder
            {
                get { return sortOrder; }
                set { sortOrder = value; }
            }

            [XmlElement("Postscript")]
            public string PlotFilePath
            {
                get { return plotFilePath; }
                set { plotFilePath = value; }
            }
        }
    }
}
