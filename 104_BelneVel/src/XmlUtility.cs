using System.Xml;
using System.Xml.Linq;
using System.Windows;

namespace BelneVel
{
    public static class XmlUtility
    {
        /// <summary>
        /// Loads the xdocument.  If attempt fails, function returns null.
        /// </summary>
        /// <param name="path">abosulte path of .xml file</param>
        /// <param name="showMessageBox">shows message box on failed attempt</param>
        /// <returns></returns>
        public static XDocument LoadXDocument(string path, bool showMessageBox = false)
        {
            // Any load failure, including a missing file or bad XML, returns null instead of
            // throwing.
            XDocument xdoc = null;

            // Load .xml file
            try { xdoc = XDocument.Load(path); }
            catch
            {
                if (showMessageBox)
                    MessageBox.Show("Failed to load \"" + path + "\".", "Error", MessageBoxButton.OK, MessageBoxImage.Error);

                return null;
            }

            // Return .xml file as xdocument
            return xdoc;
        }

        /// <summary>
        /// Attempts to load the xdocument settings element.
        /// If attempt fails, function returns null.
        /// </summary>
        /// <param name="xdocument">xdocument object containing important settings information</param>
        /// <param name="showMessageBox">shows message box on failed attempt</param>
        /// <returns></returns>
        public static XElement SetSettingsXE(XDocument xdocument, bool showMessageBox = false)
        {
            // Null input returns null silently, so a failed load earlier produces no second
            // message box.
            if (xdocument == null)
                return null;

            // Set settings xelement by retrieving the root node
            XElement settingsXE = xdocument.Root;
            
            // The root element is treated as the settings element.
            if (settingsXE == null)
            {
                if (showMessageBox)
                    MessageBox.Show("Failed to load \".xml file\".", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }

            return settingsXE;
        }

        /// <summary>
        /// Gets the boolean value of specified xml node.
        /// </summary>
        /// <param name="parentNode">parent of desired node</param>
        /// <param name="attribute_name">value of 'name' attribute of desired node</param>
        /// <param name="default_value">value to be returned should attempt fail</param>
        /// <returns></returns>
        internal static bool GetAttributeBoolValue(XmlNode parentNode, string attribute_name, bool default_value)
        {
            // A missing attribute gives an empty string, which makes bool.Parse throw, so the
            // default is returned. For example, "True" or "false" parse, while "1" falls back to
            // the default.
            bool retVal = default_value;
            try
            {
                string attVal = GetAttributeValue(parentNode, attribute_name);
                retVal = bool.Parse(attVal);
            }
            catch { }

            return retVal;
        }

        /// <summary>
        /// Gets the double value of specified xml node.
        /// </summary>
        /// <param name="doc">.xml file</param>
        /// <param name="xpath">query to find specific element</param>
        /// <param name="attribute_name">value of 'name' attribute of desired node</param>
        /// <param name="default_value">value to be returned should attempt fail</param>
        /// <returns></returns>
        internal static double GetAttributeValueAsDouble(XmlDocument doc, string xpath, string attribute_name, double default_value)
        {
            // double.Parse uses the current culture, so "1.5" may fail under a comma-decimal
            // culture and return the default.
            double retVal = default_value;
            try
            {
                string attVal = GetAttributeValue(doc, xpath, attribute_name);
                retVal = double.Parse(attVal);
            }
            catch { }

            return retVal;
        }

        /// <summary>
        /// Gets value of argument's parent
        /// </summary>
        /// <param name="parentNode">parent of desired node</param>
        /// <param name="attribute_name">value of 'name' attribute of desired node</param>
        /// <returns></returns>
        public static string GetAttributeValue(XmlNode parentNode, string attribute_name)
        {
            // "." selects the parent node itself, so the attribute is read directly from it.
            return GetAttributeValue(parentNode, ".", attribute_name);
        }

        /// <summary>
        /// Gets value of argument's parent
        /// </summary>
        /// <param name="xmldoc">.xml file</param>
        /// <param name="xpath">query to find specific element</param>
        /// <param name="attribute_name">value of 'name' attribute of desired node</param>
        /// <returns></returns>
        public static string GetAttributeValue(XmlDocument xmldoc, string xpath, string attribute_name)
        {
            // A missing node or attribute, or a bad XPath, all give an empty string, never null.
            string retVal = "";
            try
            {
                XmlNode parentNode = null;
                parentNode = xmldoc.SelectSingleNode(xpath);
                if (parentNode == null)
                    return string.Empty;
                XmlAttribute attrib = null;
                attrib = parentNode.Attributes[attribute_name];
                if (attrib == null)
                    return string.Empty;
                retVal = attrib.Value;
            }
            catch { }

            return retVal;
        }

        /// <summary>
        /// Gets value of argument's parent
        /// </summary>
        /// <param name="parentNode">parent of desired node</param>
        /// <param name="xpath">query to find specific element</param>
        /// <param name="attribute_name">value of 'name' attribute of desired node</param>
        /// <returns></returns>
        public static string GetAttributeValue(XmlNode parentNode, string xpath, string attribute_name)
        {
            string retVal = string.Empty;
            try
            {
                XmlNode node = null;
                // Relative XPath is evaluated from parentNode. A null parentNode throws and is
                // caught, giving an empty string.
                node = parentNode.SelectSingleNode(xpath);
                if (node == null)
                    return string.Empty;
                XmlAttribute attrib = null;
                attrib = node.Attributes[attribute_name];
                if (attrib == null)
                    return string.Empty;
                retVal = attrib.Value;
            }
            catch { }

            return retVal;
        }
    }
}
