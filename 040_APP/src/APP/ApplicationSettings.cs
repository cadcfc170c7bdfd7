/*
 * Builds the application's settings at startup. The constructor resets the host flags on App and
 * asks the hosting CAD process over SendMessage whether it is MicroStation or AutoCAD. It then
 * calls LoadSettingsDocuments, which loads the AutoCAD workspace config, resolves one or more
 * settings XML paths and folds them into the single Doc. The first file that parses becomes Doc,
 * and each later one is merged into it branch by branch: later files override scalar settings,
 * extend the tab lists and replace toolbars or tree views by name. Every loaded file, the merged
 * result and the workspace document are written to the startup log. The Get methods then read Doc
 * on demand, several of them letting an ExpandConfigValue setting take precedence over the XML and
 * falling back to a default when both are empty or reading fails.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using BRIVABEX.Helpers;


namespace APP
{
    /// <summary>
    /// This class handles the startup of the application
    /// </summary>
    class ApplicationSettings
    {
        /// <summary>
        /// Host application object; every host message, config expansion, workspace call and
        /// startup-log write in this class goes through it.
        /// </summary>
        internal Application App;
        /// <summary>
        /// Merged settings document, null until a settings file parses. The reader methods below
        /// check it for null first, while the Merge methods assume it is already set.
        /// </summary>
        internal XmlDocument Doc;
        /// <summary>
        /// Semicolon-separated list of settings files built by SetDocPath. It holds more than one
        /// path only when several configured files exist, which is what the constructor's
        /// merged-log section tests for.
        /// </summary>
        internal string DocPath = "";
        /// <summary>
        /// Trimmed expansions of BRADELIO_UI_SETTINGS and BRADELIO_UI_SETTINGS_MERGE, filled only
        /// when the app is started from the DLL and otherwise left empty.
        /// </summary>
        internal string BRADELIO_UI_SETTINGS = "";
        internal string BRADELIO_UI_SETTINGS_MERGE = "";

        /// <summary>
        /// Resets the host flags, asks the host which CAD platform it is, loads and merges the
        /// settings, then writes the config path and workspace document to the startup log.
        /// </summary>
        internal ApplicationSettings(Application app )
        {
            App = app;

            // Exceptions in this block are discarded, so a failing host message or load still lets
            // the constructor finish, and the logging below runs with whatever state was reached.
            try
            {
                DocPath = "";
                BRADELIO_UI_SETTINGS = "";
                BRADELIO_UI_SETTINGS_MERGE = "";
                // The workspace object is replaced and the flags reset before any host query.
                // AllowUserExit starts true, and only the AutoCAD branch turns it off.
                App.Workspace = new WorkspaceEditor.Objects.Workspace();
                App.ConfigFilePath = "";
                App.IsMicroStation = false;
                App.IsAutocad = false;
                App.AllowUserExit = true;

                // Host queries are sent only when started from the DLL. A standalone start keeps
                // both platform flags false and does not touch CadPlatform.
                if (App.StartedFromDLL )
                {
                    // The answer is compared after Trim and ToUpper, so " true " counts while
                    // "yes" or "1" do not.
                    if (App.SendMessage("IsMicroStation").Trim().ToUpper() == "TRUE")
                    {
                        App.IsMicroStation = true;
                    }
                    
                    if (App.SendMessage("IsAutocad").Trim().ToUpper() == "TRUE")
                    {
                        App.IsAutocad = true;
                        App.AllowUserExit = false;
                    }

                    App.CadPlatform = App.SendMessage("GetCadPlatform").Trim();
                }

                // This must come after IsAutocad is set, because LoadAutocadWorkspaceDocument
                // returns at once unless that flag is true.
                LoadSettingsDocuments();
            }
            catch
            {
            }

            //if the document path has multiple document paths separated by semicolons (;),
            //then the settings and configuration files are merged
            if (DocPath.IndexOf(";") >= 0)
            {
                // Reached only when SetDocPath joined two or more existing files. If none of them
                // parsed, Doc stays null and the placeholder is logged instead of the path list.
                App.AppendToStartupLog("Merged Settings Documents: ");
                if ( Doc != null )
                {
                    App.AppendToStartupLog(DocPath + "\r\n\r\n");
                }
                else
                {
                    App.AppendToStartupLog("{Files Not Loaded}" + "\r\n\r\n");
                }
                App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                App.AppendToStartupLog("-- Start of Merged Settings Document" + "\r\n");
                App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                if ( Doc != null )
                {
                    App.AppendToStartupLog(Doc.OuterXml + "\r\n");
                }
                App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
                App.AppendToStartupLog("-- End of Merged Settings Document " + "\r\n");
                App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n\r\n");
            }

            #region "-- Output of Workspace --"

            // ConfigFilePath is reset to empty above and set only by LoadAutocadWorkspaceDocument
            // when it finds a cfg file, so starts without one log the not-found placeholder.
            App.AppendToStartupLog("Config File Path: ");
            if (App.ConfigFilePath != "")
            {
                App.AppendToStartupLog(App.ConfigFilePath + "\r\n\r\n");
            }
            else
            {
                App.AppendToStartupLog("{File Not Found}" + "\r\n\r\n");
            }

            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            App.AppendToStartupLog("-- Start of Workspace Document" + "\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            // This is guarded because the workspace may hold no document, in which case only the
            // banner lines are written.
            if (App.Workspace.Document != null)
            {
                App.AppendToStartupLog(App.Workspace.Document .XmlDoc.OuterXml + "\r\n");
            }
            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            App.AppendToStartupLog("-- End of Workspace Document " + "\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n\r\n");

            #endregion
        }

        /// <summary>
        /// Seeds the workspace with the host's users1 to users5 values, then loads the first
        /// bradelio.ui.cfg found, checking the Settings folder under RootFolderPath before the
        /// assembly folder.
        /// </summary>
        internal void LoadAutocadWorkspaceDocument()
        {
            //this function is only applicable for autocad
            if (!App.IsAutocad)  return;

            App.Workspace.Initialize();

            // Each value is fetched from the host separately with the GetConfigValue: prefix. All
            // five are stored with the Equals operation before any cfg file is loaded.
            string users1 = App.SendMessage("GetConfigValue:users1");
            string users2 = App.SendMessage("GetConfigValue:users2");
            string users3 = App.SendMessage("GetConfigValue:users3");
            string users4 = App.SendMessage("GetConfigValue:users4");
            string users5 = App.SendMessage("GetConfigValue:users5");

            App.Workspace.SetConfigValue("users1", users1, WorkspaceEditor.Objects.VariableOperations.Equals, -1);
            App.Workspace.SetConfigValue("users2", users2, WorkspaceEditor.Objects.VariableOperations.Equals, -1);
            App.Workspace.SetConfigValue("users3", users3, WorkspaceEditor.Objects.VariableOperations.Equals, -1);
            App.Workspace.SetConfigValue("users4", users4, WorkspaceEditor.Objects.VariableOperations.Equals, -1);
            App.Workspace.SetConfigValue("users5", users5, WorkspaceEditor.Objects.VariableOperations.Equals, -1);


            // The first existing file is loaded and recorded in ConfigFilePath, and that ends the
            // method, so a file in the assembly folder is ignored when the Settings folder has
            // one.
            string configpath = App.RootFolderPath + "\\Settings\\bradelio.ui.cfg";
            if (System.IO.File.Exists(configpath))
            {
                App.Workspace.Load(configpath);
                App.ConfigFilePath = configpath;
                return;
            }

            configpath = App.AssemblyFolderPath + "\\bradelio.ui.cfg";
            if (System.IO.File.Exists(configpath))
            {
                App.Workspace.Load(configpath);
                App.ConfigFilePath = configpath;
                return;
            }

            // When neither file exists, the workspace is still loaded with an empty path and
            // ConfigFilePath is cleared, which the constructor logs as not found.
            App.Workspace.Load("");
            App.ConfigFilePath = "";

        }

        /// <summary>
        /// Example: BRADELIO_UI_SETTINGS "a.xml; b.xml" and BRADELIO_UI_SETTINGS_MERGE "c.xml" are
        /// joined as "a.xml; b.xml;c.xml". Each piece is trimmed and kept only if the file exists,
        /// so with b.xml missing DocPath becomes "a.xml;c.xml". The order matters because later
        /// files override earlier ones during merging.
        /// </summary>
        internal void SetDocPath()
        {
            //DocPath can either be a single configuration file path, or multiple configuration 
            //file paths - separated by semicolons (;).  If multiple configuration files are used,
            //then individual branches of those documents are merged into a single document.

            DocPath = "";

            if ( App.StartedFromDLL )
            {
                BRADELIO_UI_SETTINGS = App.ExpandConfigValue("BRADELIO_UI_SETTINGS");
                BRADELIO_UI_SETTINGS = BRADELIO_UI_SETTINGS.Trim();

                BRADELIO_UI_SETTINGS_MERGE = App.ExpandConfigValue("BRADELIO_UI_SETTINGS_MERGE");
                BRADELIO_UI_SETTINGS_MERGE = BRADELIO_UI_SETTINGS_MERGE.Trim();

                string cad_settings = BRADELIO_UI_SETTINGS;
                // The separator is added only when both parts are non-empty, so a lone merge value
                // does not start with a semicolon. Empty pieces from stray semicolons are dropped
                // by the length check below.
                if ( BRADELIO_UI_SETTINGS_MERGE != "" )
                {
                    if (cad_settings != "")
                    {
                        cad_settings += ";";
                    }
                    cad_settings += BRADELIO_UI_SETTINGS_MERGE;
                }

                foreach (string filepath in cad_settings.Split(new char[] {';'}))
                {
                    string fp = filepath.Trim();
                    if (fp.Length > 0 && File.Exists(fp))
                    {
                        if (DocPath != "")
                        {
                            DocPath += ";";
                        }

                        DocPath += fp;
                    }
                }
            }

            // This is the fallback when the app was not started from the DLL or none of the
            // configured files exist. The Settings folder under RootFolderPath is used when the
            // file is there.
            if (DocPath == "")
            {
                string filepath = App.RootFolderPath + "\\Settings" + "\\bradelio.ui.xml";
                if ( File.Exists(filepath) )
                {
                    DocPath = filepath;
                    return;
                }

                // The assembly-folder path is assigned without an existence check. If that file is
                // missing, LoadSettingsDocument logs it as not loaded and Doc stays null.
                DocPath = App.AssemblyFolderPath + "\\bradelio.ui.xml";
            }
        }

        /// <summary>
        /// Loads the AutoCAD workspace, then resolves DocPath, then loads each path in order, so
        /// the first parsed file becomes the base and later ones merge into it.
        /// </summary>
        internal void LoadSettingsDocuments()
        {
            LoadAutocadWorkspaceDocument();
            SetDocPath();

            try
            {
                // Doc is cleared so a repeated call rebuilds the merged document from scratch
                // instead of merging onto a previous result.
                Doc = null;

                foreach (string filepath in DocPath.Split(new char[] { ';' }))
                {
                    LoadSettingsDocument(filepath);
                }
            }
            catch (System.Exception ex)
            {
                // Parse errors for a single file are absorbed inside LoadSettingsDocument, so this
                // box shows failures elsewhere in the loop, such as during merging. Files after
                // the failing one are not processed.
                MessageBox.Show("Exception ocurred when trying to load settings document:\n\n" + ex.Message);
            }
        }

        /// <summary>
        /// Parses one file and logs its path and contents, then either adopts it as Doc or merges a
        /// fixed set of its branches into Doc.
        /// </summary>
        private void LoadSettingsDocument(string filepath)
        {
            XmlDocument xmldoc = new XmlDocument();
            // A missing or malformed file becomes null instead of an exception, so one bad path in
            // a list does not stop the others from loading.
            try
            {
                xmldoc.Load(filepath);
            }
            catch 
            {
                xmldoc = null;
            }

            App.AppendToStartupLog("Settings File Path: ");
            App.AppendToStartupLog(filepath + "\r\n\r\n");

            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            App.AppendToStartupLog("-- Start of Settings Document" + "\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");

            if (xmldoc != null)
            {
                App.AppendToStartupLog(xmldoc.OuterXml + "\r\n");
            }
            else
            {
                App.AppendToStartupLog("{File Not Loaded}" + "\r\n");
            }

            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n");
            App.AppendToStartupLog("-- End of Settings Document " + "\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------" + "\r\n\r\n");

            // The log is written before this check, so unreadable files still appear in the
            // startup log.
            if (xmldoc == null) return;

            // The first readable file is taken whole, including branches that are never merged.
            // From later files only the branches listed below are copied.
            if (Doc == null)
            {
                Doc = xmldoc;
                return;
            }

            // Scalar settings: the text from the later file replaces the earlier text.
            MergeNode(xmldoc, "/ApplicationSettings", "WorkspaceName");
            MergeNode(xmldoc, "/ApplicationSettings", "DisableEdit");
            MergeNode(xmldoc, "/ApplicationSettings", "DisableExit");
            MergeNode(xmldoc, "/ApplicationSettings", "UseAutohide");

            MergeNode(xmldoc, "/ApplicationSettings/Components", "AppWindow");
            MergeNode(xmldoc, "/ApplicationSettings/Components", "KeyinWindow");
            MergeNode(xmldoc, "/ApplicationSettings/Components", "UstnUIFolders");
            MergeNode(xmldoc, "/ApplicationSettings/Components", "AcadUIFolders");

            // TabList Search and Items are concatenated with ";" instead of replaced, so the
            // entries from every file accumulate.
            MergeNode_AppendInnerText(xmldoc, "/ApplicationSettings/Components/TabList", "Search");
            MergeNode_AppendInnerText(xmldoc, "/ApplicationSettings/Components/TabList", "Items");

            // Toolbars and tree views are matched on their name attribute: one with the same name
            // is overwritten, and a new name is added.
            MergeChildNodes(xmldoc, "/ApplicationSettings/Components/Toolbars", "Toolbar", "name");
            MergeChildNodes(xmldoc, "/ApplicationSettings/Components/TreeViews", "TreeView", "name");
        }

        /// <summary>
        /// Copies the text of parent_xpath/node_name from xmldoc into Doc, creating the node when
        /// Doc lacks it. Example: a Doc DisableExit of "false" and a later file's "true" give
        /// "true". If Doc lacks the parent element too, nothing is copied. Only inner text is
        /// taken, so the source node's attributes and child elements are not carried over.
        /// </summary>
        private void MergeNode(XmlDocument xmldoc, string parent_xpath, string node_name)
        {
            //This function will merge nodes in the second passed xmldoc into
            //the current xml doc (Doc)

            string xpath = parent_xpath + "/" + node_name;

            XmlNode node = xmldoc.SelectSingleNode(xpath);
            if ( node == null ) return;

            XmlNode my_node = Doc.SelectSingleNode(xpath);

            if (my_node == null)
            {
                XmlNode parent = Doc.SelectSingleNode(parent_xpath);
                if (parent != null)
                {
                    my_node = XmlHelper.CreateChildNode(parent, node_name);
                }
            }

            if (my_node != null)
            {
                my_node.InnerText =  node.InnerText;
            }

        }

        private void MergeNode_AppendInnerText(XmlDocument xmldoc, string parent_xpath, string node_name)
        {
            //This function will merge nodes in the second passed xmldoc into
            //the current xml doc (Doc) by appending a semicolon (;) to the
            //already existing inner text of the node


            string xpath = parent_xpath + "/" + node_name;

            XmlNode node = xmldoc.SelectSingleNode(xpath);
            if (node == null) return;

            // The node is looked up in Doc at the same path, and a new one is created under the
            // parent when it is missing, just as in MergeNode.
            XmlNode my_node = Doc.SelectSingleNode(xpath);

            if (my_node == null)
            {
                XmlNode parent = Doc.SelectSingleNode(parent_xpath);
                if (parent != null)
                {
                    my_node = XmlHelper.CreateChildNode(parent, node_name);
                }
            }

            if (my_node == null) return;

            // The separator is added only when both sides have text. Example: Doc Items "A;B" plus
            // a later "C" gives "A;B;C". An empty later value leaves "A;B", and an empty Doc value
            // simply takes "C".
            if ( my_node.InnerText != "" && node.InnerText != "" )
            {
                my_node.InnerText += ";";
            }

            my_node.InnerText += node.InnerText;
            
        }

        /// <summary>
        /// For each node_name element in xmldoc whose attribute_name is not blank, finds the Doc
        /// element with the same attribute value and overwrites its inner XML and attributes. When
        /// no match exists, it creates one under the parent.
        /// </summary>
        private void MergeChildNodes(XmlDocument xmldoc, string parent_xpath, string node_name, string attribute_name)
        {
            //This function will merge nodes in the second passed xmldoc into
            //the current xml doc (Doc)

            string xpath = parent_xpath + "/" + node_name;

            // SelectNodes is evaluated once before the loop, so reassigning xpath inside the loop
            // does not change which nodes are visited.
            foreach ( XmlNode node in xmldoc.SelectNodes(xpath) )
            {
                string attr_value = XmlHelper.GetAttributeValue(node, attribute_name);
                if ( attr_value.Trim() == "" ) continue;

                // Example: the name "Main" gives
                // /ApplicationSettings/Components/Toolbars/Toolbar[@name='Main'].
                xpath = parent_xpath + "/" + node_name + "[@" + attribute_name + "=" + "'" + attr_value + "']";

                // If Doc already holds several elements with the same name, only the first one is
                // updated.
                XmlNode my_node = Doc.SelectSingleNode(xpath);
                if (my_node == null)
                {
                    XmlNode parent = Doc.SelectSingleNode(parent_xpath);
                    if (parent != null)
                    {
                        my_node = XmlHelper.CreateChildNode(parent, node_name);
                    }

                }

                if (my_node != null)
                {
                    // Setting InnerXml replaces all of the existing children at once;
                    // CopyAttributes then brings over the source element's attributes.
                    my_node.InnerXml = node.InnerXml;
                    XmlHelper.CopyAttributes(node, my_node);
                }
            }
        }

        /// <summary>
        /// Editing is disallowed only when the BRADELIO_UI_DISABLE_EDIT config value, or failing
        /// that the DisableEdit element, reads TRUE, 1 or YES. Anything else, including a missing
        /// value or an exception, allows editing.
        /// </summary>
        internal bool GetAllowUserEdit()
        {
            string sValue = "";
            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_DISABLE_EDIT");
                sValue = sValue.Trim().ToUpper();

                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/DisableEdit";

                    sValue = XmlHelper.GetInnerText(Doc, xpath);
                    // The XML text is upper-cased before ExpandConfigExpression runs, and the
                    // expanded result is compared as it comes back.
                    sValue = sValue.Trim().ToUpper();
                    sValue =  App.ExpandConfigExpression(sValue);

                }

                if (sValue == "TRUE") return false;
                if (sValue == "1") return false;
                if (sValue == "YES") return false;

            }
            catch
            { }

            return true;
        }

        /// <summary>
        /// Follows the same rule as GetAllowUserEdit, using BRADELIO_UI_DISABLE_EXIT and the
        /// DisableExit element.
        /// </summary>
        internal bool GetAllowUserExit()
        {
            string sValue = "";

            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_DISABLE_EXIT");
                sValue = sValue.Trim().ToUpper();
                
                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/DisableExit";

                    sValue = XmlHelper.GetInnerText(Doc, xpath);
                    sValue = sValue.Trim().ToUpper();
                    sValue =  App.ExpandConfigExpression(sValue);

                }

                if (sValue == "TRUE") return false;
                if (sValue == "1") return false;
                if (sValue == "YES") return false;
            }
            catch
            { }

            return true;
        }

        internal string GetUstnUIFolders()
        {
            return GetUIFoldersString("UstnUIFolders");
        }

        internal string GetAcadUIFolders()
        {
            return GetUIFoldersString("AcadUIFolders");
        }

        /// <summary>
        /// Turns the semicolon list in Components/node_name into expanded folder paths. Example:
        /// "x;;y" skips the empty piece, and if x and y expand to non-empty paths X and Y the
        /// result is "X;Y". A missing Doc or empty text gives "".
        /// </summary>
        internal string GetUIFoldersString(string node_name)
        {
            string sValue = "";

            try
            {

                if (Doc == null)
                {
                    return "";
                }
                
                string xpath = "/ApplicationSettings/Components/" + node_name;
                string sInnerText = XmlHelper.GetInnerText(Doc, xpath);
                sInnerText =  App.ExpandConfigExpression(sInnerText);

                if (sInnerText == "") return "";


                //Parse into each path
                string[] sUIFolders = sInnerText.Split(new char[] { ';' });

                foreach (string uifolder in sUIFolders)
                {
                    // Each folder is expanded in its own try block, so a failing entry is skipped
                    // without losing the others.
                    try
                    {
                        if (uifolder.Length <= 0) continue;
                        string uifolder2 =  App.ExpandFolderPath(uifolder);
                        if (uifolder2.Length > 0)
                        {
                            sValue += uifolder2 + ";";
                        }
                    }
                    catch
                    { }
                }
            }
            catch
            { }

            // The trailing separator added in the loop is stripped here; when no folders survive,
            // the result is an empty string.
            sValue = sValue.Trim();
            sValue = sValue.TrimEnd(new char[] { ';' });

            return sValue;
        }

        /// <summary>
        /// The feature is on for any non-empty value other than "0", so "false" or "no" also enable
        /// it. The config value takes precedence over the ClickCount element.
        /// </summary>
        internal bool GetClickCountEnabled()
        {
            string sValue = "";
            bool bValue;

            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_CLICKCOUNT");
                sValue = sValue.Trim();


                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/ClickCount";

                    sValue = XmlHelper.GetInnerText(Doc, xpath).Trim();
                    sValue =  App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            bValue = false;
            if (sValue != "" && sValue != "0")
            {
                bValue = true;
            }

            return bValue;
        }

        /// <summary>
        /// The BRADELIO_UI_CLICKCOUNT_SERVER config value wins; otherwise the expanded
        /// ClickCountServer element is used. The result is empty when neither is set.
        /// </summary>
        internal string GetClickCountServer()
        {
            string sValue = "";

            try
            {

                sValue = App.ExpandConfigValue("BRADELIO_UI_CLICKCOUNT_SERVER");
                sValue = sValue.Trim();

   
                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/ClickCountServer";

                    sValue = XmlHelper.GetInnerText(Doc, xpath).Trim();
                    sValue =  App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            return sValue;
        }

        /// <summary>
        /// The BRADELIO_UI_WORKSPACE_NAME config value wins over the merged WorkspaceName element.
        /// Because that element is overridden by later files, the last file that sets it decides
        /// the name.
        /// </summary>
        internal string GetWorkspaceName()
        {
            string sValue = "";
            
            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_WORKSPACE_NAME");
                sValue = sValue.Trim();

                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/WorkspaceName";
                    sValue = XmlHelper.GetInnerText(Doc, xpath).Trim();
                    sValue =  App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            return sValue;
        }

        /// <summary>
        /// Normalizes the path to forward slashes with exactly one trailing slash. Example:
        /// "D:\Data\Prefs\\" becomes "D:/Data/Prefs/". An empty value stays empty instead of
        /// becoming "/".
        /// </summary>
        internal string GetUserSettingsFolder()
        {
            string sValue = "";

            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_USERSETTINGS_FOLDER");
                sValue = sValue.Trim();

                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/UserSettingsFolder";
                    sValue = XmlHelper.GetInnerText(Doc, xpath).Trim();
                    sValue =  App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            sValue = sValue.Trim();
            sValue = sValue.Replace("\\", "/");
            sValue = sValue.TrimEnd(new char[] { '/' });
            if (sValue != "")
            {
                sValue += "/";
            }

            return sValue;
        }

        /// <summary>
        /// Returns null rather than "" when no settings document loaded, so callers can tell a
        /// missing document from a missing active attribute.
        /// </summary>
        internal string GetActiveToolbarsList()
        {
            //Returns a semicolon delimited list of active toolbar names
            if (Doc == null)
            {
                return null;
            }

            string xpath = "/ApplicationSettings/Components/Toolbars";

            string sValue = XmlHelper.GetAttributeValue(Doc, xpath, "active").Trim();
            sValue =  App.ExpandConfigExpression(sValue);

            return sValue;
        }

        /// <summary>
        /// Returns every Toolbar element in document order: base-file toolbars first, followed by
        /// any new names added by merged files.
        /// </summary>
        internal XmlNodeList GetToolbarNodes()
        {
            if (Doc == null)
            {
                return null;
            }
            string xpath = "/ApplicationSettings/Components/Toolbars/Toolbar";
            return Doc.SelectNodes(xpath);
        }

        internal XmlNode GetToolbarNode(string toolbar_name)
        {
            if (Doc == null)
            {
                return null;
            }
            // Looks up a toolbar by its exact name attribute. It returns null when there is no
            // document or no match.
            string xpath = "/ApplicationSettings/Components/Toolbars/Toolbar" + "[@name='" + toolbar_name + "']";
            return Doc.SelectSingleNode(xpath);
        }

        internal XmlNodeList GetTreeViewNodes()
        {
            if (Doc == null)
            {
                return null;
            }
            string xpath = "/ApplicationSettings/Components/TreeViews/TreeView";
            return Doc.SelectNodes(xpath);
        }

        internal XmlNode GetTreeViewNode(string treeview_name)
        {
            if (Doc == null)
            {
                return null;
            }
            string xpath = "/ApplicationSettings/Components/TreeViews/TreeView" + "[@name='" + treeview_name + "']";
            return Doc.SelectSingleNode(xpath);
        }

        internal XmlNode GetAppStartNode(string name)
        {
            if (Doc == null)
            {
                return null;
            }
            // Looks up an AppStart entry by name in the AppStarter branch, which is never merged,
            // so only the first loaded file can supply it.
            string xpath = "/ApplicationSettings/AppStarter/AppStart" + "[@name='" + name + "']";
            return Doc.SelectSingleNode(xpath);
        }

        /// <summary>
        /// Returns the first AppPath under the node, in document order, whose text names an
        /// existing file. It returns "" when the node is null or no listed path exists.
        /// </summary>
        internal string GetAppStartExePath(XmlNode appstart_node)
        {
            //If there are multiple ExePaths, this function 
            //will return the first existing path

            if (appstart_node == null)
            {
                return "";
            }

            string xpath = "./AppPaths/AppPath";
            XmlNodeList nodelist = appstart_node.SelectNodes(xpath);

            if (nodelist == null)
            {
                return "";
            }

            foreach ( var node in nodelist )
            {
                string exepath = XmlHelper.GetInnerText((XmlNode) node, ".");
                if (System.IO.File.Exists(exepath))
                {
                    return exepath;
                }
            }

            return "";
        }

        /// <summary>
        /// The return value says only whether a document was available. status is true only when
        /// the expanded KeyinWindow text is exactly "1".
        /// </summary>
        internal bool GetKeyinEnabledStatus(ref bool status)
        {
            if (Doc == null)
            {
                return false;
            }

            //Get the Kewyin enabled Status
            string xpath = "/ApplicationSettings/Components/KeyinWindow";

            string val = XmlHelper.GetInnerText(Doc, xpath);
            val =  App.ExpandConfigExpression(val);

            if (val == "1") {
                status = true;
            } else {
                status = false;
            }


            return true;
        }

        /// <summary>
        /// setting_value keeps the caller's value whenever false is returned. "1" and "0" are
        /// accepted directly, then bool.Parse accepts True or False in any case, so "yes" yields
        /// false from this method.
        /// </summary>
        internal bool GetSettingValueAsBool(string setting_name, ref bool setting_value)
        {
            //This function will return true if the passed setting is found
            //and it can be parsed into a boolean value
            try
            {
                if (Doc == null)
                {
                    return false;
                }

                string xpath = "/ApplicationSettings/" + setting_name;

                XmlNode node = Doc.SelectSingleNode(xpath);
                if (node == null)
                {
                    return false; 
                }
                
                string sValue = node.InnerText.Trim();
                sValue =  App.ExpandConfigExpression(sValue);

                sValue = sValue.Trim();

                if (sValue == "")
                {
                    return false;
                }

                if (sValue == "1")
                {
                    setting_value = true;
                    return true;
                }

                if (sValue == "0")
                {
                    setting_value = false;
                    return true;
                }

                try
                {
                    setting_value = bool.Parse(sValue);
                    return true;
                }
                catch
                {
                }
            }
            catch
            {}

            return false;
        }

        /// <summary>
        /// The BRADELIO_UI_TABLIST_ITEMS config value replaces the merged Items text entirely; it
        /// does not add to it.
        /// </summary>
        internal string GetTabListItems()
        {
            string sValue = "";

            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_TABLIST_ITEMS");
                sValue = sValue.Trim();


                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/Components/TabList/Items";
                    sValue = XmlHelper.GetInnerText(Doc, xpath);
                    sValue = sValue.Trim();
                    sValue =  App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            return sValue;
        }

        /// <summary>
        /// The BRADELIO_UI_TABLIST_SEARCH config value likewise replaces the accumulated Search
        /// list from all the merged files.
        /// </summary>
        internal string GetTabListSearch()
        {
            string sValue = "";

            try
            {
                sValue = App.ExpandConfigValue("BRADELIO_UI_TABLIST_SEARCH");
                sValue = sValue.Trim();


                if (sValue == "" && Doc != null)
                {
                    string xpath = "/ApplicationSettings/Components/TabList/Search";
                    sValue = XmlHelper.GetInnerText(Doc, xpath);
                    sValue = sValue.Trim();
                    sValue = App.ExpandConfigExpression(sValue);
                }
            }
            catch
            { }

            return sValue;
        }

        /// <summary>
        /// Both form getters share GetFormSettings and differ only in the element path they pass.
        /// </summary>
        internal bool GetTabListFormSettings(ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            string xpath = "/ApplicationSettings/Components/TabList";
            return GetFormSettings(xpath, ref x, ref y, ref w, ref h, ref visible);
        }

        internal bool GetBrowserFormSettings(ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            string xpath = "/ApplicationSettings/Components/Browser";
            return GetFormSettings(xpath, ref x, ref y, ref w, ref h, ref visible);
        }

        /// <summary>
        /// Returns false and leaves the arguments untouched when the document or element is
        /// missing. The current x, y, w and h are passed as fallbacks, while visible gets false as
        /// its fallback instead of its incoming value.
        /// </summary>
        private bool GetFormSettings(string xpath, ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            if (Doc == null)
            {
                return false;
            }
            XmlNode node = Doc.SelectSingleNode(xpath);
            if (node == null)
            {
                return false;
            }

            x = XmlHelper.GetAttributeValueAsInt(node, "x", x);
            y = XmlHelper.GetAttributeValueAsInt(node, "y", y);
            w = XmlHelper.GetAttributeValueAsInt(node, "w", w);
            h = XmlHelper.GetAttributeValueAsInt(node, "h", h);
            visible = XmlHelper.GetAttributeValueAsBool(node, "visible", false);

            return true;
        }
    }
}
