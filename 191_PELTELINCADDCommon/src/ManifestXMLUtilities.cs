using System;
using System.Linq;
using System.IO;
using System.Xml.XPath;
using System.Xml.Serialization;
using System.Xml.Serialization.Configuration;
using System.Xml.Schema;
using System.Runtime.InteropServices;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// This class contains all of the necessary properties and methods necessary
    /// for storing and retrieving the Manifest XML Data file.
    /// </summary>
    public class ManifestXMLUtilities : IDisposable
    {
        #region Instance vars.
        /// <summary>
        /// Each instance creates its own three data objects, and they are read-only references for
        /// the life of the instance.
        /// </summary>
        private readonly ManifestXMLData.ProjectIdFileXmlData projectIdFileXmlData = new ManifestXMLData.ProjectIdFileXmlData();
        private readonly ManifestXMLData.ProcessedXmlData processedXmlData = new ManifestXMLData.ProcessedXmlData();
        private readonly ManifestXMLData.ProcessedByXmlData processedByXmlData = new ManifestXMLData.ProcessedByXmlData();

        /// <summary>
        /// Set once cleanup has run, so a second Dispose call or a later finalizer run skips
        /// CloseHandle.
        /// </summary>
        private bool disposed = false;
        /// <summary>
        /// Released by Dispose(bool) and then reset to IntPtr.Zero.
        /// </summary>
        private IntPtr handle;

        #endregion Instance vars.

        #region Destructor / Unmanaged methods

        /// <summary>
        /// Closes an open object handle.
        /// </summary>
        /// <param name="handle"></param>
        /// <returns></returns>
        [DllImport("Kernel32", CharSet = CharSet.Auto)]
        private static extern bool CloseHandle(IntPtr handle);

        #endregion Destructor / Unmanaged methods

        #region Deser. and Ser. methods.
        #region Deserialize de-XML manifest XML file converting it to Manifest XML Object

        /// <summary>
        /// Deser. the XML File and return the Manifest object
        /// </summary>
        /// <param name="manifestXmlFilePath"></param>
        /// <returns></returns>
        public ManifestXMLData DeserializeManifestXMLFile(string manifestXmlFilePath)
        {
            // The XmlSerializer(Type) constructor reuses its generated serialization assembly for
            // later instances of the same type, so building one per call does not regenerate code
            // each time.
            XmlSerializer serializer = new XmlSerializer(typeof(ManifestXMLData));

            // Declare event handlers for the possible exceptions
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
            // Unlike the other three handlers, this one throws, so any element that
            // ManifestXMLData does not map stops the read and no object is returned.
            serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
            // UnknownNode is raised for every unmapped node, including the attributes and elements
            // reported above, so those appear twice in the console output.
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            // Raised only while reading SOAP-encoded XML; a plain manifest file does not trigger
            // it.
            serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

            // FileMode.Open makes a missing path throw FileNotFoundException before anything is
            // read; the using block closes the stream even when Deserialize throws.
            ManifestXMLData manifestXMLData = null;

            //0) Create a FileStream object and specify the file to be loaded.
            using (FileStream fs = new FileStream(manifestXmlFilePath, FileMode.Open, FileAccess.Read))
            {
                //1) Call Deserialize() on the XmlSerializer
                manifestXMLData = (ManifestXMLData)serializer.Deserialize(fs);
            }

            return manifestXMLData;
        }

        #endregion Deserialize de-XML manifest XML file converting it to Manifest XML Object

        #region Serialize Manifest XML Object to XML file
        /// <summary>
        /// Produces a new manifest XML file from the Manifest XML Data passed 
        /// in THe path of the file that is produced is given as a parameter
        /// </summary>
        /// <param name="manifestXMLData"></param>
        /// <param name="manifestXmlFilePath"></param>
        public void SerializeManifestXMLData(ManifestXMLData manifestXMLData, string manifestXmlFilePath)
        {
            // Declared outside the try so the catch block can close a writer that was opened
            // before the failure.
            TextWriter writer = null;
            try
            {
                //1) Create an instance of the XmlSerializer and call SerializeXML()
                XmlSerializer serializer = new XmlSerializer(typeof(ManifestXMLData));

                // Declare event handlers for the possible exceptions
                serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
                serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
                serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
                serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

                // StreamWriter creates the file or truncates an existing one and writes UTF-8; if
                // Serialize then throws, the file keeps only what was written before the
                // exception.
                writer = new StreamWriter(manifestXmlFilePath);
                serializer.Serialize(writer, manifestXMLData);
                // Close flushes the buffered text to disk; without it the file can be left empty
                // or cut short.
                writer.Close();
            }
            catch (Exception)
            {
                // Null when the StreamWriter constructor itself threw, for example on a bad path
                // or a locked file.
                if (writer != null)
                {
                    writer.Close();
                }
                // A bare throw keeps the original stack trace for the caller.
                throw;
            }
        }

        #endregion Serialize Manifest XML Object to XML file
        #endregion Deser. and Ser. methods.

        #region De-XML exceptions and event handlers
        /// <summary>
        /// When an Unknown XML Attribute is found when deser. the Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownAttribute(object sender, XmlAttributeEventArgs e)
        {
            // Only logs; the attribute is skipped and reading continues.
            System.Console.WriteLine("Unknown Attribute \"" +
                e.Attr.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unknown XML Element is found when deser. the Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownElement(object sender, XmlElementEventArgs e)
        {
            System.Console.WriteLine("Unknown Element \"" +
                e.Element.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");

            // This exception stops Deserialize. The message repeats the console text so the caller
            // also gets the element name and its position.
            throw new Exception("Unknown Element \"" +
                e.Element.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unknown XML Node is found when deser. the Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownNode(object sender, XmlNodeEventArgs e)
        {
            System.Console.WriteLine("Unknown Node \"" + e.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unreferenced Object is found  when deser. the Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnreferencedObject(object sender, UnreferencedObjectEventArgs e)
        {
            // UnreferencedObject can be null, so ?. turns it into empty text instead of throwing.
            System.Console.WriteLine("Unreferenced Object: ID = \"" + e.UnreferencedId + "\" Unreferenced Object = \"" + e.UnreferencedObject?.ToString() + "\".");
        }

        #endregion De-XML exceptions and event handlers

        #region IDisposable Members
        /// <summary>
        /// Required implementation for IDisposable. We’ll call the overloaded Dispose method 
        /// with a parameter of true to clean up all managed resources. 
        /// We then call GC.SuppressFinalize to take us off the finalization queue 
        /// and prevent finalization code for this object from executing a second time. 
        /// </summary>
        public void Dispose()
        {
            //Cleans up as many managed resources as possible.
            Dispose(true);

            //Since Dispose was called directly, call SuppressFinalize to
            //take this instance off the finalization queue and prevent
            //finalization code for this object from executing a second time.
            GC.SuppressFinalize(this);
        }

        //Dispose(bool disposing) executes in two distinct scenarios.
        //If disposing equals true, the method has been called directly
        //or indirectly by a user's code. Managed and unmanaged resources
        //can be disposed.
        //If disposing equals false, the method has been called by the
        //runtime from inside the finalizer and you should not reference
        //other objects. Only unmanaged resources can be disposed.

        /// <summary>
        /// Real Destructor method
        /// If disposing equals true, the method has been called directly or indirectly 
        /// by a user's code. Managed and unmanaged resources can be disposed.
        /// If disposing equals false, the method has been called by the runtime 
        /// from inside the finalizer and you should not reference other objects.
        /// Only unmanaged resources can be disposed.
        /// </summary>
        /// <param name="disposing"></param>
        private void Dispose(bool disposing)
        {
            //Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                //If disposing equals true, dispose all managed and unmanaged resources.
                if (disposing)
                {
                    //Dispose managed resources.
                }

                //Call the appropriate methods to clean up
                //unmanaged resources here.
                //If disposing is false,
                //only the following code is executed.
                if (handle != IntPtr.Zero) CloseHandle(handle);
                // Cleared after closing so the field no longer holds the released value.
                handle = IntPtr.Zero;

                //Note disposing has been done.
                disposed = true;
            }
        }

        /// <summary>
        /// Use C# destructor syntax for finalization code.
        /// This destructor will run only if the Dispose method
        /// does not get called.
        /// It gives your base class the opportunity to finalize.
        /// Do not provide destructors in types derived from this class.
        /// </summary>
        ~ManifestXMLUtilities()
        {
            //Do not re-create Dispose clean-up code here.
            //Calling Dispose(false) is optimal in terms of
            //readability and maintainability.
            Dispose(false);
        }

        #endregion IDisposable Members
    }
}
