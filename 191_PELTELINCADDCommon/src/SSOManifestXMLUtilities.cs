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
    /// This class Serializes/Deserializes the SSO Manifest XML Data
    /// </summary>
    public class SSOManifestXMLUtilities : IDisposable
    {

        #region Destructor / Unmanaged methods

        /// <summary>
        /// Closes an open object handle.
        /// </summary>
        /// <param name="handle"></param>
        /// <returns></returns>
        [DllImport("Kernel32", CharSet = CharSet.Auto)]
        private static extern bool CloseHandle(IntPtr handle);

        #endregion Destructor / Unmanaged methods

        #region Members used to create the XML file
        
        #region Deser. and Ser. methods.
        #region Deserialize de-XML SSO Manifest XML file converting it to SSO Manifest Object

        /// <summary>
        /// Deser. the XML File and return SSO object
        /// </summary>
        /// <param name="ssoManifestFilePath"></param>
        /// <returns></returns>
        public SSOManifestXMLData DeserializeSSOManifestXMLFile(string ssoManifestFilePath)
        {
            // A new serializer per call; the Type-only constructor reuses its generated assembly
            // for SSOManifestXMLData.
            XmlSerializer serializer = new XmlSerializer(typeof(SSOManifestXMLData));

            // Declare event handlers for the possible exceptions
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
            // The SSO reader only logs unknown elements and skips them; only the manifest reader
            // treats them as fatal.
            serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
            // Raised for every unmapped node, so unknown attributes and elements show up twice in
            // the log.
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            // Raised only for SOAP-encoded input.
            serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

            SSOManifestXMLData ssoManifestXMLData = null;

            // FileMode.Open throws FileNotFoundException for a missing file; the using block
            // closes the stream on every exit path.
            using (FileStream fs = new FileStream(ssoManifestFilePath, FileMode.Open, FileAccess.Read))
            {
                ssoManifestXMLData = (SSOManifestXMLData)serializer.Deserialize(fs);
            }

            return ssoManifestXMLData;
        }

        #endregion Deserialize de-XML SSO Manifest XML file converting it to SSO Manifest Object

        #region Serialize SSO Manifest Object to XML file
        /// <summary>
        /// Produces a new SSO manifest XML file from the SSO Manifest XML Data passed 
        /// in THe path of the file that is produced is given as a parameter
        /// </summary>
        /// <param name="ssoManifestXMLData"></param>
        /// <param name="ssoManifestFilePath"></param>
        public void SerializeSSOManifestXMLFile(SSOManifestXMLData ssoManifestXMLData, string ssoManifestFilePath)
        {
            // Declared outside the try so the catch can close a writer opened before the failure.
            TextWriter writer = null;
            try
            {
                //1) Create an instance of the XmlSerializer and call SerializeXML()
                XmlSerializer serializer = new XmlSerializer(typeof(SSOManifestXMLData));

                // Declare event handlers for the possible exceptions
                serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
                serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
                serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
                serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

                // Creates or truncates the file. A failure during Serialize leaves only the text
                // written so far.
                writer = new StreamWriter(ssoManifestFilePath);
                serializer.Serialize(writer, ssoManifestXMLData);

                // Close flushes the buffer; the file is incomplete until this runs.
                writer.Close();
            }
            catch (Exception)
            {
                // Null when opening the file itself failed.
                if (writer != null)
                {
                    writer.Close();
                }
                // Rethrows with the original stack trace.
                throw;
            }
        }
        #endregion Serialize SSO Manifest Object to XML file
        #endregion Deser. and Ser. methods.

        #region De-XML exceptions and event handlers

        /// <summary>
        /// When an Unknown XML Attribute is found when deser. the SSO Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownAttribute(object sender, XmlAttributeEventArgs e)
        {
            System.Console.WriteLine("Unknown Attribute \"" +
                e.Attr.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unknown XML Element is found when deser. the SSO Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownElement(object sender, XmlElementEventArgs e)
        {
            // Logs only; reading continues past the unknown element.
            System.Console.WriteLine("Unknown Element \"" +
                e.Element.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unknown XML Node is found when deser. the SSO Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownNode(object sender, XmlNodeEventArgs e)
        {
            System.Console.WriteLine("Unknown Node \"" + e.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unreferenced Object is found  when deser. the SSO Manifest XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnreferencedObject(object sender, UnreferencedObjectEventArgs e)
        {
            // ?. keeps a null UnreferencedObject from throwing inside the handler.
            System.Console.WriteLine("Unreferenced Object: ID = \"" + e.UnreferencedId + "\" Unreferenced Object = \"" + e.UnreferencedObject?.ToString() + "\".");
        }

        #endregion De-XML exceptions and event handlers
        #endregion Members used to create the XML file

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
        ~SSOManifestXMLUtilities()
        {
            //Do not re-create Dispose clean-up code here.
            //Calling Dispose(false) is optimal in terms of
            //readability and maintainability.
            Dispose(false);
        }

        #endregion IDisposable Members

        #region Instance variables.
        /// <summary>
        /// Declared after their use; member order in a C# class does not affect access, and both
        /// start at false and IntPtr.Zero.
        /// </summary>
        private bool disposed = false;
        private IntPtr handle;
        #endregion Instance variables.
    }
}
