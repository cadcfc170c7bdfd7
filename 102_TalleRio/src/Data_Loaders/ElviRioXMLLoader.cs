/*
 * Reads ElviRio.xml into a RibbonTabData tree and writes such a tree back out, both through
 * XmlSerializer. Handlers attached to the serializer print unknown attributes, elements and nodes
 * to the console, and the read goes on instead of failing. Both methods are static and need no
 * instance. The class also carries a dispose pattern that releases a Kernel32 handle field.
 */
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;
using System.Xml.Serialization;

using TalleRio.Data_Classes;

using static System.Console;

namespace TalleRio.Data_Loaders {
    [SupportedOSPlatform("windows")]
    public class ElviRioXMLLoader: IDisposable {
        [DllImport("Kernel32")]
        private static extern bool CloseHandle(IntPtr handle);

        private bool _disposed = false;
        private IntPtr _handle;

        /// <summary>
        /// Opens the existing file with the given access mode, which throws if the file is missing,
        /// and deserializes the whole tree in one pass. The using block closes the stream before
        /// the result returns. Unknown content is reported by the handlers and skipped; an unknown
        /// element raises both UnknownNode and UnknownElement, so it prints two lines.
        /// </summary>
        public static RibbonTabData DeserializeElviRioXMLFile(string ribbonTabXMLFilePath, FileAccess fileAccess) {
            XmlSerializer xmlSerializer = new(typeof(RibbonTabData));
            xmlSerializer.UnknownAttribute += serializer_UnknownAttribute;
            xmlSerializer.UnknownElement += serializer_UnknownElement;
            xmlSerializer.UnknownNode += serializer_UnknownNode;
            xmlSerializer.UnreferencedObject += serializer_UnreferencedObject;

            RibbonTabData? ElviRioData = null;
            using (FileStream fileStream = new(ribbonTabXMLFilePath, FileMode.Open, fileAccess)) {
                ElviRioData = (RibbonTabData?) xmlSerializer.Deserialize(fileStream);
            }

            return ElviRioData!;
        }

        /// <summary>
        /// StreamWriter creates the target file or overwrites it. If serialization throws, the
        /// writer is closed first, then the bare throw rethrows the original exception with its
        /// stack trace.
        /// </summary>
        public static void SerializeElviRioXMLFile(RibbonTabData ribbonTabData, string ribbonTabXMLFilePath) {
            TextWriter? xmlTextWriter = null;

            try {
                XmlSerializer xmlSerializer = new(typeof(RibbonTabData));
                xmlSerializer.UnknownAttribute += serializer_UnknownAttribute;
                xmlSerializer.UnknownElement += serializer_UnknownElement;
                xmlSerializer.UnknownNode += serializer_UnknownNode;
                xmlSerializer.UnreferencedObject += serializer_UnreferencedObject;

                xmlTextWriter = new StreamWriter(ribbonTabXMLFilePath);
                xmlSerializer.Serialize(xmlTextWriter, ribbonTabData);
                xmlTextWriter.Close();
            } catch (Exception) {
                if (xmlTextWriter != null) xmlTextWriter.Close();
                throw;
            }
        }

        /// <summary>
        /// The line and position come from the XML reader and point at the unrecognised attribute
        /// in the source file.
        /// </summary>
        private static void serializer_UnknownAttribute(object? sender, XmlAttributeEventArgs e) {
            WriteLine("Unknown Attribute \"" + e.Attr.Name + "\" found at line number \"" + e.LineNumber + "\" in position \"" + e.LinePosition + "\".");
        }

        private static void serializer_UnknownElement(object? sender, XmlElementEventArgs e) {
            WriteLine("Unknown Element \"" + e.Element.Name + "\" found at line number \"" + e.LineNumber + "\" in position \"" + e.LinePosition + "\".");
        }

        private static void serializer_UnknownNode(object? sender, XmlNodeEventArgs e) {
            WriteLine("Unknown Node \"" + e.Name + "\" found at line number \"" + e.LineNumber + "\" in position \"" + e.LinePosition + "\".");
        }

        /// <summary>
        /// Raised for SOAP-encoded objects that carry an id but are never referenced; the id and
        /// the object's ToString text are printed.
        /// </summary>
        private static void serializer_UnreferencedObject(object? sender, UnreferencedObjectEventArgs e) {
            WriteLine("Unreferenced Object: ID = \"" + e.UnreferencedId + "\" Unreferenced Object = \"" + e.UnreferencedObject + "\".");
        }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        [SupportedOSPlatform("windows")]
        private void Dispose(bool disposing) {
            if (!_disposed) {
                if (disposing) {
                }

                CloseHandle(_handle);
                _handle = IntPtr.Zero;
            }

            _disposed = true;
        }

        ~ElviRioXMLLoader() {
            Dispose(false);
        }
    }
}
