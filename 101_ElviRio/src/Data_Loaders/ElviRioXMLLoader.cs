/*
 * Reads and writes RibbonTabData objects as XML files using XmlSerializer. Both static methods
 * build a serializer, attach four static handlers that print unexpected XML content to the
 * console, and then stream to or from the given path. The instance side holds a native handle,
 * which is released through Kernel32 CloseHandle using the dispose-and-finalizer pattern.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml.Schema;
using System.Xml.Serialization;

using System.Windows;

using ElviRio.Data_Classes;

namespace ElviRio.Data_Loaders
{
    public class ElviRioXMLLoader : IDisposable
    {
        #region Private Fields

        private IntPtr _handle; // File handle
        /// <summary>
        /// Set after the first Dispose(bool) call, so a second Dispose or a later finalizer run
        /// does not call CloseHandle again.
        /// </summary>
        private bool _disposed;

        [DllImport("Kernel32", EntryPoint = "CloseHandle")]
        private extern static bool CloseHandle(IntPtr handle);

        #endregion Private Fields

        #region Public Methods

        /// <summary>
        /// Uses FileMode.Open, so a missing file throws instead of being created, and fileAccess
        /// must allow reading. The using block closes the stream even when Deserialize throws on
        /// malformed XML. Unknown attributes, elements and nodes do not stop deserialization; the
        /// handlers report them and the data is skipped.
        /// </summary>
        public static RibbonTabData DeserializeElviRioXMLFile(string ribbonTabXMLFilePath, FileAccess fileAccess)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(RibbonTabData));
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
            serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

            RibbonTabData ribbonTabData = null;
            using (FileStream fileStream = new FileStream(ribbonTabXMLFilePath, FileMode.Open, fileAccess))
            {
                ribbonTabData = (RibbonTabData)serializer.Deserialize(fileStream);
            }

            return ribbonTabData;
        }

        /// <summary>
        /// StreamWriter creates the file or overwrites an existing one. On any failure the writer
        /// is closed before the bare throw rethrows the original exception with its stack trace.
        /// </summary>
        public static void SerializeElviRioXMLFile(RibbonTabData ribbonTabData, string ribbonTabXMLFilePath)
        {
            TextWriter tw = null;
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(RibbonTabData));
                serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
                serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
                serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
                serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

                tw = new StreamWriter(ribbonTabXMLFilePath);
                serializer.Serialize(tw, ribbonTabData);
                tw.Close();
            }
            catch (Exception)
            {
                if (tw != null) tw.Close();
                throw;
            }
        }

        /// <summary>
        /// Reports the unknown attribute's name together with the line and position the serializer
        /// supplies.
        /// </summary>
        private static void serializer_UnknownAttribute(object sender, XmlAttributeEventArgs e)
        {
            System.Console.WriteLine("Unknown Attribute \"" + e.Attr.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }

        private static void serializer_UnknownElement(object sender, XmlElementEventArgs e)
        {
            System.Console.WriteLine("Unknown Element \"" + e.Element.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }

        private static void serializer_UnknownNode(object sender, XmlNodeEventArgs e)
        {
            System.Console.WriteLine("Unknown Node \"" + e.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }

        private static void serializer_UnreferencedObject(object sender, UnreferencedObjectEventArgs e)
        {
            // The null-conditional operator lets an unreferenced object that is null print as
            // empty text rather than throw.
            System.Console.WriteLine("Unreferenced Object: ID = \"" + e.UnreferencedId + "\" Unreferenced Object = \"" + e.UnreferencedObject?.ToString() + "\".");
        }

        #endregion Public Methods

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            // Suppressing finalization means the finalizer cannot run Dispose(false) after an
            // explicit Dispose.
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable Members

        #region Private Methods

        /// <summary>
        /// The disposing flag is not checked, so explicit disposal and finalization take the same
        /// path.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                CloseHandle(_handle);
                _handle = IntPtr.Zero;
            }
            _disposed = true;
        }

        /// <summary>
        /// Finalizer
        /// </summary>
        ~ElviRioXMLLoader()
        {
            // Runs only if Dispose was never called, because Dispose suppresses finalization.
            Dispose(false);
        }

        #endregion Private Methods
    }
}
