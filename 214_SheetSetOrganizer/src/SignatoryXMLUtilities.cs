using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Reads a project's signature files: the XML files in its _meta_info folder whose root element is Signature (the
    /// signatory's files with their SHA-1 and URL), as the project checker finds them.
    /// </summary>
    public class SignatoryXMLUtilities : IDisposable
    {
        /// <summary>The signature files of the project, by name.</summary>
        public List<string> GetSignatoryFilesList(string projectRoot)
        {
            string metaInfoDirectory = Path.Combine(projectRoot, "_meta_info");
            if (!Directory.Exists(metaInfoDirectory))
            {
                return new List<string>();
            }
            return Directory.GetFiles(metaInfoDirectory, "*.xml").Where(IsSignatureFile).OrderBy(f => f, StringComparer.OrdinalIgnoreCase).ToList();
        }

        public SignatoryXMLData DeserializeSignatoryXMLFile(string signatoryFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(SignatoryXMLData));
            using (StreamReader reader = new StreamReader(signatoryFilePath))
            {
                return (SignatoryXMLData)serializer.Deserialize(reader);
            }
        }

        private static bool IsSignatureFile(string filePath)
        {
            try
            {
                using (XmlReader reader = XmlReader.Create(filePath))
                {
                    return reader.MoveToContent() == XmlNodeType.Element && reader.LocalName == "Signature";
                }
            }
            catch (XmlException)
            {
                return false;
            }
        }

        public void Dispose()
        {
        }
    }
}
