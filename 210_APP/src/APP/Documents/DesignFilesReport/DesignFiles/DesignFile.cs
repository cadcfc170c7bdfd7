/*
 * Holds one design file's path, format and list of Model entries as an XML-serializable object.
 * The Create overloads build an instance from an XmlDocument or from an XML string through
 * BaseXmlObject.
 */
namespace APP.Documents.DesignFilesReport.DesignFiles
{
    using System.Xml;

    using System.Collections;
    using System.IO;
    using System.Xml.Serialization;






    using APP;

    using System.Net.Mail;
    using System.Net.Mime;




    using APP.Documents.DesignFilesReport.DesignFiles.Models;


    public class DesignFile : BaseXmlObject
    {
        [XmlAttribute("filepath")]
        public string FilePath;

        [XmlAttribute("fileformat")]
        public string FileFormat;

        /// <summary>
        /// Models is a non-generic ArrayList, so XmlArrayItem names the element type the serializer
        /// reads and writes as Model.
        /// </summary>
        [XmlArray("Models")]
        [XmlArrayItem("Model", typeof(Model))]
        public ArrayList Models;

        public DesignFile()
        {
            this.FilePath = "";
            this.FileFormat = "";

            Models = new ArrayList();
        }
        /// <summary>
        /// Unlike the other constructors, this one leaves FileFormat null.
        /// </summary>
        public DesignFile( string fullpath )
        {
            this.FilePath = fullpath;

            Models = new ArrayList();
        }
        public DesignFile(string fullpath, string fileformat)
        {
            this.FilePath = fullpath;
            this.FileFormat = fileformat;

            Models = new ArrayList();
        }

        /// <summary>
        /// Hides the base Create so callers get a DesignFile directly. The base call is given the
        /// target type, and its result is cast.
        /// </summary>
        public new static DesignFile Create(XmlDocument xmldoc)
        {
            return (DesignFile)BaseXmlObject.Create(xmldoc, typeof(DesignFile));
        }

        public new static DesignFile Create(string xml)
        {
            return (DesignFile)BaseXmlObject.Create(xml, typeof(DesignFile));
        }
    }
}
