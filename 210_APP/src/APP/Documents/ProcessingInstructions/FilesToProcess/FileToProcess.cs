/*
 * Holds one file's full path, serialized as element text; the empty constructor serves
 * XmlSerializer.
 */
using System.Xml.Serialization;

namespace APP.Documents.ProcessingInstructions.FilesToProcess
{
    public class FileToProcess
    {
        [XmlText()]
        public string FullPath;
        public FileToProcess() { }

        public FileToProcess(string fullpath)
        {
            FullPath = fullpath;
        }

    }
}
