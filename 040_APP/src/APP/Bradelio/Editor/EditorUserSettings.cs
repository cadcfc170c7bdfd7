/*
 * Keeps two lists of recently opened file names, one for the tab list editor and one for the
 * toolbar editor, and persists them in an XML file in the application's temp folder. The
 * constructor creates both lists, loads the file into Doc and fills the lists from it, then writes
 * the file path and the whole XML into the startup log. Save does not write back the loaded Doc:
 * it builds a new document from an embedded XML template, appends the current list entries and
 * writes it to DocPath. DocPath is set by SetDocPath, which LoadSettingsDocument calls, so Save
 * relies on the constructor having run it.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml;

using BRIVABEX.Helpers;

namespace APP.Bradelio.Editor
{
    internal class EditorUserSettings
    {
        internal Application App;

        internal XmlDocument Doc;
        internal string DocPath = "";

        internal ArrayList ToolbarEditorRecentFiles;
        internal ArrayList TabListEditorRecentFiles;

        /// <summary>
        /// The lists are created before loading so that LoadRecentFiles has somewhere to append;
        /// any exception in the whole sequence is swallowed, leaving the object partly logged.
        /// </summary>
        internal EditorUserSettings(Application app)
        {
            try
            {
                App = app;
                TabListEditorRecentFiles = new ArrayList();
                ToolbarEditorRecentFiles = new ArrayList();
                LoadSettingsDocument();

                App.AppendToStartupLog("Settings File Path: ");
                // Doc is null both when the file is missing and when loading failed, so both cases
                // log File Not Found.
                if (Doc != null)
                {
                    App.AppendToStartupLog(DocPath + "\r\n\r\n");
                }
                else
                {
                    App.AppendToStartupLog("{File Not Found}\r\n\r\n");
                }

                App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
                App.AppendToStartupLog("-- Start of Settings Document\r\n");
                App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
                if (Doc != null)
                {
                    App.AppendToStartupLog(Doc.OuterXml + "\r\n");
                }
                App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
                App.AppendToStartupLog("-- End of Settings Document \r\n");
                App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n\r\n");
            }
            catch
            {
            }
        }

        internal void SetDocPath()
        {
            DocPath = "";
            // The file name is joined to TempFolderPath with no separator, so that path has to end
            // with one.
            DocPath = App.TempFolderPath + "EditorUserSettings.xml";
        }

        /// <summary>
        /// Returns with Doc set only after a successful load; a missing file, or an exception
        /// (after its message box), falls through to Doc = null, and lists may keep entries added
        /// before the exception.
        /// </summary>
        internal void LoadSettingsDocument()
        {
            try
            {
                SetDocPath();
                if (System.IO.File.Exists(DocPath) == true)
                {
                    Doc = new XmlDocument();
                    Doc.Load(DocPath);
                    LoadRecentFiles("TabListEditor", TabListEditorRecentFiles);
                    LoadRecentFiles("ToolbarEditor", ToolbarEditorRecentFiles);
                    return;
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Exception ocurred when trying to load settings document:\n\n" + ex.Message);
            }
            Doc = null;
        }

        /// <summary>
        /// Appends the InnerText of each child of the named node, in document order, without
        /// clearing my_list first; a missing node leaves the list unchanged.
        /// </summary>
        internal void LoadRecentFiles(string node_name, ArrayList my_list)
        {
            string xpath = "/EditorUserSettings/RecentFiles/" + node_name;
            XmlNode root_node = Doc.SelectSingleNode(xpath);
            if (root_node == null)
            {
                return;
            }

            foreach (Object object_loopVariable in root_node.ChildNodes)
            {
                string file_name = ((XmlNode)(object_loopVariable)).InnerText;
                my_list.Add(file_name);
            }

        }

        /// <summary>
        /// Starting from the template means only the two lists are written; other content of the
        /// loaded Doc is not carried over, and Doc itself is not updated.
        /// </summary>
        internal void Save()
        {
            try
            {
                string my_xml = AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.EditorUserSettings.xml");
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.LoadXml(my_xml);

                AddFromArrayList("TabListEditor", TabListEditorRecentFiles, xmldoc);
                AddFromArrayList("ToolbarEditor", ToolbarEditorRecentFiles, xmldoc);

                xmldoc.Save(DocPath);
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Unable to save editor settings.\n\n" + ex.Message);
            }

        }

        /// <summary>
        /// The template must contain the node at this path; an empty list adds nothing.
        /// </summary>
        private void AddFromArrayList(string node_name, ArrayList list, XmlDocument xmldoc)
        {
            string xpath = "/EditorUserSettings/RecentFiles/" + node_name;

            XmlNode root_node = xmldoc.SelectSingleNode(xpath);

            foreach (string tmpFile in list)
            {
                XmlNode new_node = xmldoc.CreateElement("RecentFile");

                new_node.InnerText = tmpFile;
                root_node.AppendChild(new_node);
            }

        }
    }
}
