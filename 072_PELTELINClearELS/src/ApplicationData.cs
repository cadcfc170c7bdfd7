/*
 * Reads level names from an XML file kept in the assembly's folder. Each read of LevelNames
 * reloads the document through InitAppData. InitAppData resets the static Doc, loads the file and
 * checks for an ApplicationData root. Any failure is logged and leaves Doc null, and LevelNames
 * then returns null. Otherwise each child of ApplicationData/CustomLineStyles contributes its name
 * attribute, in document order.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

namespace PELTELIN.ClearELS
{
    public class ApplicationData
    {
        /// <summary>
        /// Shared by all the static members; it is null whenever the last load or root check
        /// failed.
        /// </summary>
        private static XmlDocument Doc;

        public static List<string> LevelNames
        {
            get
            {
                if (!InitAppData())
                    return null;

                List<string> lstNames = new List<string>();

                foreach (XmlNode node in (Doc.SelectSingleNode("ApplicationData/CustomLineStyles").ChildNodes))
                    lstNames.Add(XmlHelper.GetAttributeValue(node, "name"));

                return lstNames;

            }
        }

        #region Method Access

        /// <summary>
        /// Returns true only when the file both loads and has the expected root. Exceptions thrown
        /// outside LoadSettingsDocument's own catch are logged here and also give false.
        /// </summary>
        public static bool InitAppData() // refreshing
        {
            try
            {
                Doc = null;
                string file = ApplicationFolders.AppExecutable + @"\Peltelin.ClearELS.xml";

                if (LoadSettingsDocument(file))
                {
                    if (!ValidateDocument("/ApplicationData"))
                    {
                        string connMessage = "Unable to load the application data:\n";
                        connMessage += file + "\n\n";
                        connMessage += "Root node [ApplicationSettings] is missing.    \n";
                        if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine(connMessage); }
                        return false;
                    }
                    else
                        return true;
                }
            }
            catch (ArgumentNullException argn)
            {
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION [ARGUMENT] - ApplicationSettings: " + argn.Message); }
            }
            catch (Exception ex)
            {
                if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine("EXCEPTION - ApplicationSettings: " + ex.Message); }
            }
            return false;
        }

        internal static bool LoadSettingsDocument(string DocPath)
        {
            Doc = new XmlDocument();
            // With no resolver set, the load does not fetch external DTDs or entities that the
            // file refers to.
            Doc.XmlResolver = null;
            try
            {
                Doc.Load(DocPath);
            }
            catch (Exception ex)
            {

            string connMessage = "EXCEPTION - Unable to load application settings:\n";
            connMessage += DocPath + "\n\n";
            connMessage += ex.Message;
            if (ClearELSApp.log != null) { ClearELSApp.log.WriteLine(connMessage); }
            Doc = null;
            return false;
            }
            return true;
        }

        private static bool ValidateDocument(string sRootNodeName)
        {
            // Clearing Doc when the root is missing means later readers see null instead of a
            // document of the wrong shape.
            if (Doc.SelectSingleNode(sRootNodeName) == null)
            {
                Doc = null;
                return false;
            }
            else
                return true;


        }

        #endregion Method Access
    }
}
