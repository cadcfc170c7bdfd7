/*
 * Shapes the project manifest for XmlSerializer: a Manifest root with four attributes, a SubSet
 * element, a Header holding the project ID file, the signed file list and the processing record,
 * and a Project.Files list. Each nested class maps one element, and every member starts with a
 * default, so serializing a fresh instance gives a complete document. When a file is read,
 * XmlSerializer builds the objects with these defaults and calls a setter only for the attributes
 * and elements present, so a missing one keeps its default. Many setters trim, which strips
 * surrounding whitespace from text read from the file.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Reflection;

namespace PELTELIN.CADD.Common
{
    [XmlRoot("Manifest")]
    public class ManifestXMLData
    {
        private string projectType = "AutoCAD";

        [XmlAttribute]
        public string ProjectType
        {
            get { return projectType; }
            // Trim needs a non-null value; an attribute read as " AutoCAD " is stored as
            // "AutoCAD".
            set { projectType = value.Trim(); }
        }

        private string applicationMode = "PELTELIN";

        [XmlAttribute]
        public string ApplicationMode
        {
            get { return applicationMode; }
            set { applicationMode = value.Trim(); }
        }

        /// <summary>
        /// Defaults to the simple name of the assembly that contains this class, evaluated each
        /// time an instance is built.
        /// </summary>
        private string createdBy = Assembly.GetExecutingAssembly().GetName().Name;

        [XmlAttribute]
        public string CreatedBy
        {
            get { return createdBy; }
            // The incoming value is kept, so reading a manifest preserves its CreatedBy.
            set { createdBy = value; }
        }

        /// <summary>
        /// Captured from this assembly's version when each instance is built, as the dotted text of
        /// its version parts.
        /// </summary>
        private string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

        [XmlAttribute]
        public string Version
        {
            get { return version; }
            // The incoming value is kept, so the version read from a file is preserved.
            set { version = value; }
        }

        /*---------SubSet---------------*/
        public class SubSetXMLData
        {
            /// <summary>
            /// The subset strings start empty rather than null, so a new manifest writes each of
            /// these four elements with no text instead of leaving them out.
            /// </summary>
            private string parentDeliveryKey = "";
            private string parentDate = "";
            private string parentTime = "";
            private string subSetUsage = "";
            
            [XmlElement("ParentDeliveryKey")]
            public string ParentDeliveryKey
            {
                get { return parentDeliveryKey; }
                set { parentDeliveryKey = value; }
            }
            [XmlElement("ParentDate")]
            public string ParentDate
            {
                get { return parentDate; }
                set { parentDate = value; }
            }
            [XmlElement("ParentTime")]
            public string ParentTime
            {
                get { return parentTime; }
                set { parentTime = value; }
            }
            [XmlElement("SubSetUsage")]
            public string SubSetUsage
            {
                get { return subSetUsage; }
                set { subSetUsage = value; }
            }
        }

        private SubSetXMLData subSetData = new SubSetXMLData();

        /// <summary>
        /// IsNullable = false means a null SubSetData is left out of the XML instead of being
        /// written as an xsi:nil element.
        /// </summary>
        [XmlElement("SubSet", IsNullable = false)]
        public SubSetXMLData SubSetData
        {
            get { return subSetData; }
            set { subSetData = value; }
        }

        /*Signature*/
        public class ManifestXMLHeaderData
        {
            /// <summary>
            /// Each part of the header is created up front, so Header always serializes with
            /// ProjectID.File, Signature.Files and Processed present.
            /// </summary>
            private ProjectIdFileXmlData projectIdFile = new ProjectIdFileXmlData();
            private List<ProjectFile> signatureFiles = new List<ProjectFile>();
            private ProcessedXmlData processed = new ProcessedXmlData();
            // Signature related fields ends here.

            [XmlElement("ProjectID.File")]
            public ProjectIdFileXmlData ProjectIdFile
            {
                get { return projectIdFile; }
                set { projectIdFile = value; }
            }

            /// <summary>
            /// Writes a Signature.Files wrapper element with one File child per entry; an empty
            /// list still writes the empty wrapper.
            /// </summary>
            [XmlArray("Signature.Files")]
            [XmlArrayItem("File")]
            public List<ProjectFile> SignatureFiles
            {
                get { return signatureFiles; }
                set { signatureFiles = value; }
            }

            [XmlElement("Processed")]
            public ProcessedXmlData Processed
            {
                get { return processed; }
                set { processed = value; }
            }
        }

        /// <summary>
        /// Holds the project ID file reference as URL and PeddsKey child elements of
        /// ProjectID.File.
        /// </summary>
        public class ProjectIdFileXmlData
        {
            private string uRL = "";
            private string peddsKey = "";

            [XmlElement("URL")]
            public string URL
            {
                get { return uRL; }
                set { uRL = value.Trim(); }
            }

            [XmlElement("PeddsKey")]
            public string PeddsKey
            {
                get { return peddsKey; }
                set { peddsKey = value.Trim(); }
            }
        }

        public class ProcessedXmlData
        {
            private ProcessedByXmlData proccesedBy = new ProcessedByXmlData();
            /// <summary>
            /// Date and Time are plain strings, so no format is parsed or checked on read or write.
            /// </summary>
            private string date = "";
            private string time = "";
            private string description = "";
            [XmlElement("By")]
            public ProcessedByXmlData ProccesedBy
            {
                get { return proccesedBy; }
                set { proccesedBy = value; }
            }

            [XmlElement("Date")]
            public string Date
            {
                get { return date; }
                set { date = value.Trim(); }
            }

            [XmlElement("Time")]
            public string Time
            {
                get { return time; }
                set { time = value.Trim(); }
            }

            [XmlElement("Description")]
            public string Description
            {
                get { return description; }
                set { description = value.Trim(); }
            }
        }

        public class ProcessedByXmlData
        {
            private string name = "";
            private string title = "";
            [XmlElement("Name")]
            public string Name
            {
                get { return name; }
                set { name = value.Trim(); }
            }

            [XmlElement("Title")]
            public string Title
            {
                get { return title; }
                set { title = value.Trim(); }
            }

        }
        /* Signature related member ends here */

        private ManifestXMLHeaderData manifestHeaderXMLData = new ManifestXMLHeaderData();

        [XmlElement("Header")]
        public ManifestXMLHeaderData ManifestHeaderXMLData
        {
            get { return manifestHeaderXMLData; }
            set { manifestHeaderXMLData = value; }
        }

        /// <summary>
        /// Wraps a single ProjectFile in a File element.
        /// </summary>
        public class FileXML
        {
            private ProjectFile projectFile = new ProjectFile();

            [XmlElement("File")]
            public ProjectFile ProjectFile
            {
                get { return projectFile; }
                set { projectFile = value; }
            }
        }

        /// <summary>
        /// One file entry: URL and SHA-1 are serialized as elements, while value is marked
        /// XmlIgnore and exists only in memory.
        /// </summary>
        public class ProjectFile
        {
            [XmlIgnore]
            public int value;
            private string url = "";
            private string sha1 = "";
            [XmlElement("URL")]
            public string URL
            {
                get { return url; }
                set { url = value.Trim(); }
            }
            [XmlElement("SHA-1")]
            public string SHA1
            {
                get { return sha1; }
                set { sha1 = value.Trim(); }
            }

            /// <summary>
            /// Matches on URL alone after ToUpper, so "a/b.dwg" and "A/B.DWG" are equal even with
            /// different SHA-1 values. The same reference returns true at once, and any object that
            /// is not a ProjectFile gives false.
            /// </summary>
            public override bool Equals(object other)
            {
                if (this == other) return true;
                ProjectFile pf = other as ProjectFile;
                if (pf == null)
                    return false;

                if (this.URL.ToUpper() != pf.URL.ToUpper())
                {
                    return false;
                }
                return true;
            }

            /// <summary>
            /// The hash is the in-memory value field, which is 0 unless code sets it.
            /// </summary>
            public override int GetHashCode()
            {
                return value;
            }
        }

        private List<ProjectFile> projectFiles = new List<ProjectFile>();

        /// <summary>
        /// Project.Files wraps one File element per entry, the same File shape used inside
        /// Signature.Files.
        /// </summary>
        [XmlArray("Project.Files")]
        [XmlArrayItem("File")]
        public List<ProjectFile> ProjectFiles
        {
            get { return projectFiles; }
            set { projectFiles = value; }
        }
    }
}
