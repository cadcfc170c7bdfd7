using System;
using System.Linq;
using System.IO;
using System.Xml.Serialization;
using System.Runtime.InteropServices;

using PELTELIN.CADD.Common.Xml;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// This class Serializes/Deserializes the project Index XMLData
    /// </summary>
    public class ProjectIndexXMLUtilities : IDisposable
    {
        #region Instance variables.
        /// <summary>
        /// Set once cleanup has run, so repeated Dispose calls and the finalizer do not call
        /// CloseHandle again.
        /// </summary>
        private bool disposed = false;
        /// <summary>
        /// Released by Dispose(bool) and then reset to IntPtr.Zero.
        /// </summary>
        private IntPtr handle;
        #endregion Instance variables.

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

        /// <summary>
        /// Deser. the Project Index XML File and return the Project Index object
        /// </summary>
        /// <param name="projectIndexXmlFilePath"></param>
        /// <returns></returns>
        public ProjectIndexXMLData DeserializeProjectIndexXMLFile(string projectIndexXmlFilePath)
        {
            // A new serializer per call; the Type-only constructor reuses its generated assembly,
            // so this does not regenerate code each time.
            XmlSerializer serializer = new XmlSerializer(typeof(ProjectIndexXMLData));

            // Declare event handlers for the possible exceptions
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
            // Here an unknown element is only logged and skipped, so an index file with extra
            // elements still loads. The manifest reader throws instead.
            serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
            // Fires for every unmapped node, so unknown attributes and elements are logged a
            // second time here.
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

            ProjectIndexXMLData projectIndexXMLData = null;

            // FileMode.Open throws FileNotFoundException for a missing file; the stream is closed
            // even if Deserialize throws.
            using (FileStream fs = new FileStream(projectIndexXmlFilePath, FileMode.Open))
            {
                projectIndexXMLData = (ProjectIndexXMLData)serializer.Deserialize(fs);
            }

            return projectIndexXMLData;
        }

        /// <summary>
        /// Writes the Project Index XML Data to the file at the given path
        /// </summary>
        /// <param name="projectIndexXMLData"></param>
        /// <param name="projectIndexXmlFilePath"></param>
        public void SerializeProjectIndexXMLFile(ProjectIndexXMLData projectIndexXMLData, string projectIndexXmlFilePath)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(ProjectIndexXMLData));

            // Declare event handlers for the possible exceptions
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);
            serializer.UnknownElement += new XmlElementEventHandler(serializer_UnknownElement);
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            serializer.UnreferencedObject += new UnreferencedObjectEventHandler(serializer_UnreferencedObject);

            // Declared before the using block, but the using statement still owns it and disposes
            // it on exit.
            TextWriter writer = null;

            // The file is truncated on open. Disposal flushes and closes it even when Serialize
            // throws, which can leave partial content behind.
            using (writer = new StreamWriter(projectIndexXmlFilePath))
            {
                serializer.Serialize(writer, projectIndexXMLData);
            }
        }

        #endregion Deser. and Ser. methods.

        #region Deser. and Ser. exceptions and event handlers

        /// <summary>
        /// When an Unknown XML Attribute is found when deser. the Project Index XML File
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
        /// When an Unknown XML Element is found when deser. the Project Index XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownElement(object sender, XmlElementEventArgs e)
        {
            // Logs only; unlike ManifestXMLUtilities this does not abort the read.
            System.Console.WriteLine("Unknown Element \"" +
                e.Element.Name + "\" found at line number \"" +
                e.LineNumber.ToString() + "\" in position \"" +
                e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unknown XML Node is found when deser. the Project Index XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnknownNode(object sender, XmlNodeEventArgs e)
        {
            System.Console.WriteLine("Unknown Node \"" + e.Name + "\" found at line number \"" + e.LineNumber.ToString() + "\" in position \"" + e.LinePosition.ToString() + "\".");
        }
        /// <summary>
        /// When an Unreferenced Object is found  when deser. the Project Index XML File
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void serializer_UnreferencedObject(object sender, UnreferencedObjectEventArgs e)
        {
            // A null UnreferencedObject prints as empty text because of the ?. operator.
            System.Console.WriteLine("Unreferenced Object: ID = \"" + e.UnreferencedId + "\" Unreferenced Object = \"" + e.UnreferencedObject?.ToString() + "\".");
        }

        #endregion Deser. and Ser. exceptions and event handlers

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
        ~ProjectIndexXMLUtilities()
        {
            //Do not re-create Dispose clean-up code here.
            //Calling Dispose(false) is optimal in terms of
            //readability and maintainability.
            Dispose(false);
        }

        #endregion IDisposable Members
    }
}
