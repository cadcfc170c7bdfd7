/*
 * Provides the two XML steps SettingsUtility uses to read its settings file. LoadXDocument parses
 * the file and returns null on any failure. SetSettingsXE returns the document's root element, or
 * null when the document or its root is missing. Both show an error box only when showMessageBox
 * is true.
 */
using System.Linq;
using System.Xml.Linq;
using System.Windows;
namespace APP.PeltelinSigns
{
    public static class XDocHelpers
    {
        /// <summary>
        /// Load the XDocument from an xml file. 
        /// </summary>
        public static XDocument LoadXDocument(string path, bool showMessageBox = false)
        {
            XDocument xdocument = null;
            try
            {
                xdocument = XDocument.Load(path);
            }
            catch
            {
                if (showMessageBox)
                {
                    System.Windows.MessageBox.Show($"Failed to load \"{path}\".", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                }
                return null;
            }


            return xdocument;
        }

        /// <summary>
        /// Set the XElement to the root of the XDocument
        /// </summary>
        public static XElement SetSettingsXE(XDocument xdocument, bool showMessageBox = false)
        {
            // A null document returns null silently, even when showMessageBox is true.
            if (xdocument == null)
            {
                return null;
            }

            XElement settingsXE = xdocument.Root;

            if (settingsXE == null)
            {
                if (showMessageBox)
                {
                    System.Windows.MessageBox.Show($"Failed to load \".xml file\".", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                }
                return null;
            }

            return settingsXE;
        }
    }
}
