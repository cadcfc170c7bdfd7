/*
 * Shapes the signature document for XmlSerializer: a Signature root with Version and Application
 * attributes, a Header, and a Project.Files list of signed files. The Header groups a Processed
 * date and time, a Professional type, number and name, and a Description. Every string setter
 * trims, and every member starts with a default, so a fresh instance serializes as a complete
 * document and a file that is read keeps the defaults for anything absent.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Reflection;

namespace PELTELIN.CADD.Common
{
    [Serializable]
    [XmlRoot("Signature")]
    public class SignatoryXMLData
    {
        [Serializable]
        public class HeaderXMLData
        {
            /// <summary>
            /// Both header parts are built together with the header, so Processed and Professional
            /// are always written.
            /// </summary>
            private ProcessedXMLData processedData = new ProcessedXMLData();
            private ProfessionalXMLData processionalData = new ProfessionalXMLData();
            private string description = "";
            
            [XmlElement("Processed")]
            public ProcessedXMLData ProcessedData
            {
                get { return processedData; }
                set { processedData = value; }
            }

            [XmlElement("Professional")]
            public ProfessionalXMLData ProcessionalData
            {
                get { return processionalData; }
                set { processionalData = value; }
            }
            [XmlElement("Description")]
            public string Description
            {
                get { return description; }
                set { description = value.Trim(); }
            }
        }
        [Serializable]
        public class ProcessedXMLData
        {
            /// <summary>
            /// Time and Date are free text; no format is parsed or checked.
            /// </summary>
            private string time = "";
            private string date = "";

            [XmlElement("Time")]
            public string Time
            {
                get { return time; }
                set { time = value.Trim(); ;  }
            }
            [XmlElement("Date")]
            public string Date
            {
                get { return date; }
                set { date = value.Trim(); ;  }
            }
        }
        [Serializable]
        public class ProfessionalXMLData
        {
            private string type = "";
            private string number = "";
            private string name = "";

            [XmlElement("Type")]
            public string Type
            {
                get { return type; }
                set { type = value.Trim(); }
            }
            [XmlElement("Number")]
            public string Number
            {
                get { return number; }
                set { number = value.Trim(); }
            }
           
            [XmlElement("Name")]
            public string Name
            {
                get { return name; }
                set { name = value.Trim(); }
            }
        }

        /// <summary>
        /// Holding the list in its own class gives a Project.Files element with repeated File
        /// children, the same XML shape that ManifestXMLData gets from XmlArray and XmlArrayItem.
        /// </summary>
        [Serializable]
        public class FileXMLData
        {
            private List<SignedFileXMLData> signedFileData = new List<SignedFileXMLData>();
            
            [XmlElement("File")]
            public List<SignedFileXMLData> SignedFileData
            {
                get { return signedFileData; }
                set { signedFileData = value; }
            }
        }

        /// <summary>
        /// One signed file, written as Description, SHA-1 and URL elements.
        /// </summary>
        [Serializable]
        public class SignedFileXMLData
        {
            /// <summary>
            /// Not written to XML; it is not used by GetHashCode.
            /// </summary>
            [XmlIgnore]
            public int value;
            private string description = "";
            private string sha1 = "";
            private string url = "";
            [XmlElement("Description")]
            public string Description
            {
                get { return description; }
                set { description = value.Trim();}
            }
            [XmlElement("SHA-1")]
            public string SHA1
            {
                get { return sha1; }
                set { sha1 = value.Trim(); }
            }
            [XmlElement("URL")]
            public string URL
            {
                get { return url; }
                set { url = value.Trim(); }
            }
            /// <summary>
            /// Two entries are equal when their URLs match after ToUpper, whatever their SHA-1 or
            /// Description; for example "docs/a.pdf" and "DOCS/A.PDF" are equal. The same reference
            /// returns true at once, and any object that is not a SignedFileXMLData gives false.
            /// </summary>
            public override bool Equals(object other)
            {
                if (this == other) return true;
                SignedFileXMLData sf = other as SignedFileXMLData;
                if (sf == null)
                    return false;

                if (this.URL.ToUpper() != sf.URL.ToUpper())
                {
                    return false;
                }
                return true;
            }

            /// <summary>
            /// URL-equal entries hash alike, matching Equals.
            /// </summary>
            public override int GetHashCode()
            {
                return URL.ToUpper().GetHashCode();
            }
        }

        /*SignatoryXML Data*/

        private string softwareVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        
        /// <summary>
        /// These setters keep the value read from the file, trimmed.
        /// </summary>
        [XmlAttribute("Version")]
        public string SoftwareVersion
        {
            get { return softwareVersion; }
            set { softwareVersion = value.Trim(); }
        }

        /// <summary>
        /// Written as the Application attribute; the default is fixed text, not read from the
        /// assembly.
        /// </summary>
        private string createdBy = "PELTELIN.CADD.Common.dll";

        [XmlAttribute("Application")]
        public string CreatedBy
        {
            get { return createdBy; }
            set { createdBy = value.Trim(); }
        }
        private HeaderXMLData headerData = new HeaderXMLData();
        private FileXMLData signedFiles = new FileXMLData();
        
        [XmlElement("Header")]
        public HeaderXMLData HeaderData
        {
            get { return headerData; }
            set { headerData = value; }
        }
        /// <summary>
        /// Project.Files here is a single FileXMLData element whose File children come from that
        /// object's own list.
        /// </summary>
        [XmlElement("Project.Files")]
        public FileXMLData SignedFiles
        {
            get { return signedFiles; }
            set { signedFiles = value; }
        }
    }
}
