/*
 * Maps a ProcessingInstructions XML root onto two lists, the file operations and the files to
 * process, and adds typed Create factories that cast the base class's untyped deserialization
 * result to Document. Callers either load a document or build one, then append entries through the
 * Add methods, each of which returns the index at which the ArrayList stored the item.
 */
using System.Xml.Serialization;
using APP.Documents;
using APP.Documents.ProcessingInstructions.FilesToProcess;
using APP.Documents.ProcessingInstructions.FileOperations;
using System.Collections;

namespace APP.Documents.ProcessingInstructions
{
    [XmlRootAttribute("ProcessingInstructions")]
    public class Document : BaseXmlObject
    {
        // Operations that can be performed on each file or the list of files as a whole
        [System.Xml.Serialization.XmlArrayItem("FileOperation",typeof(FileOperation))]
        [System.Xml.Serialization.XmlArray("FileOperations")]
        public ArrayList FileOperations;

        // Describes a list of Files to be processed which are read from an input xml document
        [System.Xml.Serialization.XmlArrayItem("File", typeof(FileToProcess))]
        [System.Xml.Serialization.XmlArray("FilesToProcess")]
        public ArrayList FilesToProcess;


        public Document()
        {
            // Both lists start empty so the Add methods work on a newly built document.
            FileOperations = new ArrayList();
            FilesToProcess = new ArrayList();
        }

        public static Document Create(System.Xml.XmlDocument xmldoc)
        {
            // The two-argument call binds to the inherited protected overload, not back to this
            // method, so it does not recurse.
            return (Document)Document.Create(xmldoc, typeof(Document));
        }

        public static Document Create(string xml)
        {
            // Yields null for a string that is not well-formed XML, because the base loader
            // catches the parse error; the cast passes null through.
            return (Document)Document.Create(xml, typeof(Document));
        }

        public static Document CreateFromFile(string fullpath)
        {
            return (Document)Document.CreateFromFile(fullpath, typeof(Document));
        }

        public int AddFileToProcess(FileToProcess file)
        {
            return FilesToProcess.Add(file);
        }

        public int AddFileToProcess(string fullpath)
        {
            FileToProcess file = new FileToProcess(fullpath);
            return FilesToProcess.Add(file);
        }
        public int AddFileOperation(FileOperation operation)
        {
            return FileOperations.Add(operation);
        }
    }
}
