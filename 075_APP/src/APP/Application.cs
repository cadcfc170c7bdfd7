/*
 * Acts as the central object of a MicroStation add-in. It holds the paths, XML catalogues, forms
 * and helper objects that the rest of the add-in reaches through one shared instance. Startup must
 * run after AddIn is assigned: it builds the messaging channel from the add-in's handle, then the
 * build and quantity helpers, then loads the toolbar. Almost every query to the host goes through
 * SendMessage, which sends a "Command:argument" string and gets a string reply. Loading works out
 * the component folder from the active design file, loads the global and project catalogues or
 * creates them, and sends a stripped copy of the categories to the host.
 */
using System;
using System.IO;
using System.Xml;

using System.Windows.Forms;
using System.Drawing;

using Microsoft.Win32;

using APP.Landscape.Forms;
using APP.Landscape.Methods;

using CMH = BRIVABEX.Helpers;

namespace APP
{
    /// <summary>
    /// Application home object
    /// </summary>
    public class Application
    {
        #region Internal fields

        //Stores assembly path.
        internal string AssemblyLocation = "";
        /// <summary>
        /// Folder searched for the global template file and the batch processor executable. File
        /// names are appended with a leading backslash, so this path is expected to have no
        /// trailing separator.
        /// </summary>
        internal string AssemblyFolderPath = "";

        /// <summary>
        /// SetComponentFolderPath sets this to the project root plus \landscp. Both catalogue paths
        /// are built from it, so it must be set before GetLandscapeDocuments runs.
        /// </summary>
        internal string ComponentFolderPath = "";
    
        /// <summary>
        /// Full paths of the global and project catalogue files, rebuilt on every call to
        /// GetLandscapeDocuments.
        /// </summary>
        internal string GlobalDocumentPath = "";
        internal string ProjectDocumentPath = "";

        /// <summary>
        /// Name of the running command. StartCommand and SetCommandState set it, and
        /// ClearCommandState resets it to empty.
        /// </summary>
        internal string CurrentCommand = "";

        /// <summary>
        /// Session folder under local application data, created by InitializeTempFolder and always
        /// ending in a directory separator. CreateTemporaryDesignFile appends a file name directly,
        /// so that trailing separator is required.
        /// </summary>
        internal string TempFolderPath = "";
        /// <summary>
        /// Read from host configuration variables during InitializeTempFolder.
        /// </summary>
        internal string HostTempFolderPath = "";
        internal string CMBatchTempFolderPath = "";

        /// <summary>
        /// Set by CreateTemporaryDesignFile to a fixed file name inside TempFolderPath.
        /// </summary>
        internal string TempDgnFilePath = "";
        /// <summary>
        /// Cleared and then set by SetSeedDgnFilePath. It stays empty when no seed file is found.
        /// </summary>
        internal string SeedDgnFilePath = "";

        internal string SavedDgnFullPath = "";

        internal string LogFolderPath = "";
        internal string LoggingDocFullPath = "";

        #endregion

        #region Internal forms and classes

        //MicroStation AddIn main object
        internal AddInMain AddIn;

        //Main toolbar form
        internal MainToolbarForm MainForm;

        //Form, single instanced child form
        internal System.Windows.Forms.Form ChildForm;

        //MsgBoxEx dialog
        internal BRIVABEX.Dialogs.MessageBoxEx.MessageBoxEx MessageBoxEx;

        /// <summary>
        /// Channel to the host, created in Startup. While it is null, SendMessage returns an empty
        /// string and PostMessage does nothing.
        /// </summary>
        internal ApplicationMessages Messaging;

        internal BuildMethods BuildMethods;
        internal QuantityTabulationMethods QuantityTabulationMethods;

        // Contains MicroStation keyin command line
        internal string[] Arguments;
        #endregion

        #region XML

        /// <summary>
        /// The global document holds categories with their items, fields and settings groups. The
        /// project document holds Category/Items copies of the items added to the project.
        /// </summary>
        internal XmlDocument GlobalDocument;
        internal XmlDocument ProjectDocument;
        internal XmlDocument DgnDocument;
        internal XmlDocument QuantityTabulationDocument;
        internal XmlDocument LoggingDoc;
        internal XmlNode LoggingNode;

        #endregion

        internal bool SuspendNewDesignFileEvents = true;

        internal bool RunningInHiddenMode = false;

        /// <summary>
        /// Screen offset that GetMainFormLocation subtracts and SetMainFormLocation adds back, so
        /// toolbar positions are handled relative to the host client area. It stays 0,0 until it is
        /// assigned.
        /// </summary>
        internal System.Drawing.Point MicroStationClientAreaOrigin;

        #region Application infrastructure

        /// <summary>
        /// Class instance constructor
        /// </summary>
        public Application()
        {
        }

        /// <summary>
        /// Queues a key-in that unloads the MDL application whose name lacks the .NET suffix. Any
        /// exception from the COM call is ignored.
        /// </summary>
        internal void UnloadMdlApp()
        {
            try
            {
                AddInMain.ComApp.CadInputQueue.SendKeyin("MDL UNLOAD PELTELIN.LANDSCAPE");
            }
            catch
            {
            }
        }

        /// <summary>
        /// Terminates class instance
        /// </summary>
        internal void ExitInstance()
        {
            // Startup must have run first, because QuantityTabulationMethods is used here without
            // a null check.
            QuantityTabulationMethods.SaveDocument();

            if (MainForm != null)
            {
                // The flag is raised before Close, and the reference is cleared afterwards so
                // later null checks on MainForm treat the toolbar as gone.
                MainForm.AllowToClose = true;
                MainForm.Close();
                MainForm = null;
            }

            try
            {
                // UnloadAllowed is set before the unload key-in is queued. An exception from the
                // COM call is ignored so that shutdown can finish.
                AddIn.UnloadAllowed = true;
                AddInMain.ComApp.CadInputQueue.SendKeyin("MDL UNLOAD PELTELIN.LANDSCAPE.NET");
            }
            catch
            {
            }
        }

        /// <summary>
        /// Initializes class instance
        /// </summary>
        internal void Startup()
        {
            // Order matters here. Messaging must exist before LoadMainForm, which talks to the
            // host through SendMessage, and AddIn must already be assigned to supply the handle.
            Messaging = new ApplicationMessages(this, AddIn.MessagingHandle);

            BuildMethods = new BuildMethods(this);
            QuantityTabulationMethods = new QuantityTabulationMethods(this);

            // LoadMainForm throws when the design file is outside a component folder or the
            // catalogues fail to load. That exception passes up out of Startup.
            LoadMainForm();
        }

        /// <summary>
        /// Any reply other than the exact string "True" counts as "not a design file" and returns
        /// false without an attempt to open.
        /// </summary>
        internal bool OpenDesignFile(string filepath, bool read_only)
        {
            string isdgn = "";

            isdgn = SendMessage("IsDesignFile:" + filepath);

            if (isdgn != "True")
            {
                return false;
            }

            // The level-filter value is saved and forced to 0 for the open. It is restored
            // afterwards whether or not the open worked, because a COM exception is swallowed
            // before the restore line runs.
            string curr_level_filter = SendMessage("ExpandConfigValue:PELTELIN_LEVELFILTER");

            SendMessage("SetConfigValue:PELTELIN_LEVELFILTER=0");

            Bentley.Interop.MicroStationDGN.DesignFile df = null;

            try
            {
                // Version 7 files are opened read-only. A failed open leaves df null, which turns
                // into the false result.
                df = AddInMain.ComApp.OpenDesignFile(filepath, read_only,
                        Bentley.Interop.MicroStationDGN.MsdV7Action.msdV7ActionReadOnly);
            }
            catch
            {
            }

            SendMessage("SetConfigValue:PELTELIN_LEVELFILTER=" + curr_level_filter);

            if (df != null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Sets up the session temp folder in three steps. Folders under the root whose names do
        /// not start with today's date are removed, a new timestamped folder is created, and its
        /// path is sent to the host. For example, at 14:05:09.123 the folder is
        /// &lt;root&gt;\yyyy.MM.dd.140509.123\. Throws if the folder cannot be created.
        /// </summary>
        internal void InitializeTempFolder()
        {
            HostTempFolderPath = SendMessage("ExpandConfigValue:PELTELIN_LANDSCAPE_TEMP_DIR");
            CMBatchTempFolderPath = SendMessage("ExpandConfigValue:CMBATCH_TEMP_DIR");

            string app_data_folder = System.Environment.GetFolderPath(
                System.Environment.SpecialFolder.LocalApplicationData);

            app_data_folder += "\\PELTELIN2010\\Landscape\\Temp\\";

            // Matching against this prefix is a plain string StartsWith, so every folder created
            // on the same day is kept.
            string yyyymmdd = DateTime.Now.ToString("yyyy.MM.dd");

            //delete any current folders from previous sessions on different dates to clean up the temp folder:
            DeleteTempSubFolders(app_data_folder, yyyymmdd, true);

            //create a unique temp folder path:
            CreateTempFolderPath(app_data_folder, yyyymmdd, true);

            //store the unique path in the host app config file:
            SendMessage("SetTempFolderPath:" + TempFolderPath);
        }

        /// <summary>
        /// Any failure, whether in building the name or creating the folder, can show a box and
        /// then always throws. Callers therefore get either a created TempFolderPath or an
        /// exception. The message shows whatever TempFolderPath held when the failure happened.
        /// </summary>
        private void CreateTempFolderPath(string temp_root, string yyyymmdd, bool show_messages)
        {
            try
            {
                TempFolderPath = GetUniqueFolderPath(temp_root, yyyymmdd);

                Directory.CreateDirectory(TempFolderPath);
            }
            catch
            {
                if (show_messages)
                {
                    string msg = "Landscape was unable to create the temp folder.  You may have a Windows permissions issue.    ";

                    msg += "\n";
                    msg += "Temp Folder:\n";
                    msg += TempFolderPath + "     \n\n";

                    MessageBox.Show(msg, "Landscape - Unable to initialize temp folder");
                }

                throw new Exception("Unable to initialize temp folder: \n" + TempFolderPath);
            }
        }

        /// <summary>
        /// When the root exists, deletes each subfolder whose name lacks today's prefix and then
        /// returns. A folder that cannot be deleted, for example one still in use, stays in place
        /// without notice. When the root is missing it is created, and only a failure of that
        /// creation throws.
        /// </summary>
        private void DeleteTempSubFolders(string temp_root, string yyyymmdd, bool show_messages)
        {
            DirectoryInfo di = new DirectoryInfo(temp_root);

            if (di.Exists)
            {
                DirectoryInfo[] dis = di.GetDirectories();

                foreach (DirectoryInfo d in dis)
                {
                    try
                    {
                        // Folders from other sessions on the same date match the prefix and are
                        // kept, so an instance still running today does not lose its folder.
                        if (!d.Name.StartsWith(yyyymmdd))
                        {
                            //delete temp sub-folders that don't match the current date
                            Directory.Delete(d.FullName, true);
                        }
                    }
                    catch
                    {
                    }
                }

                return;
            }

            try
            {
                di.Create();
            }
            catch (Exception e)
            {
                if (show_messages)
                {
                    string msg = "";

                    msg += "Landscape was unable to create the temp folder.  ";
                    msg += "You may have a Windows permissions issue.  ";

                    msg += "Temp Folder:\n";
                    msg += temp_root + "     \n\n";
                    msg += "Exception: " + e.Message;

                    MessageBox.Show(msg, "Landscape - Unable to initialize temp folder");
                }

                throw new Exception("Unable to initialize temp folder: \n" + temp_root);
            }
        }

        /// <summary>
        /// Tries up to 1001 names of the form parent + prefix + .HHmmss.fff + separator and returns
        /// the first one that does not exist. Each try reads the clock again, so a clash within one
        /// millisecond clears once the time moves on. After the last try, the last candidate is
        /// returned even if it exists.
        /// </summary>
        private string GetUniqueFolderPath(string parent_folder_path, string root_file_name)
        {
            int i = 0;
            string s;

            do
            {
                // The parent path is joined without adding a separator, so it must already end in
                // one, as the temp root does.
                s = parent_folder_path + root_file_name;

                s += DateTime.Now.ToString(".HHmmss.fff");

                s += Path.DirectorySeparatorChar;

                if (!Directory.Exists(s)) return s;

                i++;

            } while (i <= 1000);  //we should get a unique folder by now.

            return s;
        }

        #endregion

        #region Main form and methods

        /// <summary>
        /// Shows main form.
        /// </summary>
        private void LoadMainForm()
        {
            bool ok;

            // Steps in order: work out the component folder, load the catalogues, bring the host
            // window forward, then either run a startup command or create the toolbar once.
            ok = SetComponentFolderPath(false);

            if (!ok)
            {
                // Throws rather than returning false, so Startup fails when the active file is
                // outside a project or the project has no landscp folder.
                throw new Exception("Current design file is not located in a Landscape component folder.");
            }

            if (!GetLandscapeDocuments())
            {
                throw new Exception("Unable to load the required landscape XML documents.");
            }

            SendMessage("SetMicroStationFocus");
            SendMessage("SetMicroStationTop");

            // A non-empty reply names a command to run at startup. That path returns before the
            // toolbar is created, so MainForm stays null.
            string startup_command = SendMessage("GetStartupCommand");

            //the pending_state.xml file requested we run a particular command when the application starts up:
            if (startup_command.Length > 0)
            {
                Messaging.RunMessage(startup_command);
                return;
            }

            if (MainForm == null)
            {
                //show the main form off screen first
                MainForm = new MainToolbarForm(this);
                // The form is first shown far off screen so that it has a window handle to
                // register as owned by the host before it is moved into view.
                MainForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
                MainForm.SetDesktopLocation(-1000, -1000);
                MainForm.Show();

                SendMessage("SetAppWindowOwned:" + MainForm.Handle.ToString());

                int x = 0, y = 0;

                try
                {
                    // The reply is expected as "x,y". A missing or malformed reply leaves both x
                    // and y at 0.
                    string loc = SendMessage("GetAppWindowLocation");

                    string[] tokens = loc.Split(',');

                    x = int.Parse(tokens[0]);
                    y = int.Parse(tokens[1]);
                }
                catch
                {
                }

                // The toolbar is placed at an offset from the host window. For example, a host
                // window at 40,30 puts the toolbar at 240,130.
                int x2 = x + 200;
                int y2 = y + 100;

                MainForm.SetDesktopLocation(x2, y2);

                SendMessage("SetFocus:" + MainForm.Handle.ToString());
            }
        }

        internal string StartCommand(string command_name)
        {
            // CurrentCommand is set before sending, in both outcomes. MainForm must exist, because
            // its tool settings are read without a check.
            CurrentCommand = command_name;

            string tool_settings = MainForm.ToolSettings.GetToolSettings(command_name);

            string message = command_name + ":" + tool_settings;

            string command_string = SendMessage(message);

            // A non-empty reply from the host is returned as is and the toolbar is left untouched.
            // An empty reply resets the toolbar panels and gives focus to the tool settings.
            if (command_string != "") return command_string;

            MainForm.HideCurrentItemSettings();
            MainForm.RefreshToolbar();
            MainForm.ToolSettings.Focus();

            return "";
        }

        /// <summary>
        /// The global catalogue is seeded from Peltelin.Landscape.xml next to the assembly the
        /// first time it is missing. The project catalogue is built from the embedded schema and
        /// gets one empty Category/Items pair for each global category. Each failure shows a box
        /// and returns false instead of throwing.
        /// </summary>
        internal bool GetLandscapeDocuments()
        {
            try
            {
                GlobalDocument = new XmlDocument();
                ProjectDocument = new XmlDocument();

                GlobalDocumentPath = ComponentFolderPath + @"\Peltelin.Landscape.Global.xml";
                ProjectDocumentPath = ComponentFolderPath + @"\Peltelin.Landscape.Project.xml";

                if (!File.Exists(GlobalDocumentPath))
                {
                    string template_file_path = AssemblyFolderPath + @"\Peltelin.Landscape.xml";

                    if (!File.Exists(template_file_path))
                    {
                        MessageBox.Show("File not found: " + template_file_path);
                        return false;
                    }

                    // The template is loaded and saved again rather than copied as a file, so a
                    // malformed template is caught here with its own message.
                    XmlDocument doc = new XmlDocument();

                    try
                    {
                        doc.Load(template_file_path);
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show("Invalid Xml Document: " + template_file_path + "\n\n" + e.Message);
                        return false;
                    }

                    try
                    {
                        doc.Save(GlobalDocumentPath);
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show("Unable to save Xml Document: " + GlobalDocumentPath + "\n\n" + e.Message);
                        return false;
                    }
                }

                // A load error on either catalogue falls through to the outer catch, which shows a
                // box and returns false.
                GlobalDocument.Load(GlobalDocumentPath);

                //validate project document
                if (File.Exists(ProjectDocumentPath))
                {
                    ProjectDocument.Load(ProjectDocumentPath);
                }
                else
                {
                    //the project document doesn't exist, create a new one from scratch:
                    string embedded_xml = CMH.AssemblyHelper.GetEmbeddedResource(
                        "Peltelin.Landscape.Embedded.Xml.ValidateProjectSchema.xml");

                    ProjectDocument.LoadXml(embedded_xml);

                    // The embedded schema's Categories content is emptied and then refilled from
                    // the global categories, so a new project file has the global category names
                    // with empty item lists. For example, global categories Trees and Shrubs give
                    // two Category elements, each with one empty Items child.
                    XmlNode rootNode = SelectCategoriesNode();

                    rootNode.InnerXml = "";

                    // SelectCategoryNodes reads from GlobalDocument, which is why the global
                    // catalogue must be loaded before this point.
                    XmlNodeList catNodes = SelectCategoryNodes();

                    foreach (XmlNode catNode in catNodes)
                    {
                        //get cat label
                        string s = CMH.XmlHelper.GetAttributeValue(catNode, "name");

                        //create child node
                        XmlNode categoryNode = CMH.XmlHelper.CreateChildNode(rootNode, "Category");
                        CMH.XmlHelper.AppendAttribute(categoryNode, "name", s);
                        CMH.XmlHelper.CreateChildNode(categoryNode, "Items");
                    }

                    try
                    {
                        ProjectDocument.Save(ProjectDocumentPath);
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show("Unable to save Xml Document: " + ProjectDocumentPath + "\n\n" + e.Message);
                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show("Error getting landscape documents: " + e.Message);
                return false;
            }

            try
            {
                //set the categories xml that will be sent to scripts:
                XmlDocument infoDoc = new XmlDocument();
                // Works on a copy so that clearing content does not change GlobalDocument. Each
                // Item and Field keeps its attributes but loses its child content before the copy
                // is sent to the host.
                infoDoc.LoadXml(GlobalDocument.OuterXml);
                XmlNodeList globalItemNodes = infoDoc.SelectNodes(
                    @"/LandscapeGlobalDocument/Categories/Category/Items/Item");

                foreach (XmlNode node in globalItemNodes)
                {
                    node.InnerXml = "";
                }

                XmlNodeList fieldNodes = infoDoc.SelectNodes(
                    @"/LandscapeGlobalDocument/Categories/Category/Fields/Field");

                foreach (XmlNode node in fieldNodes)
                {
                    node.InnerXml = "";
                }

                // A failure here also returns false, even though both catalogues have already
                // loaded.
                SendMessage("SetCategoriesDocument:" + infoDoc.OuterXml);
            }
            catch (Exception e)
            {
                MessageBox.Show("Error setting categories document: " + e.Message);
                return false;
            }

            return true;
        }

        //this method adds the item specified in the input node to the
        //local (i.e. project) document
        internal XmlNode AddToProject(XmlNode item_node)
        {
            // item_node must sit at Category/Items/Item in the global catalogue, because the
            // category name is read two parents up. An item already present under the same ref_id
            // is returned as it is, so adding it again creates no duplicate. A category missing
            // from the project gives null; AddProjectCategory is what creates categories.
            XmlNode itemNode = null;
            XmlNode categoryNode = null;
            XmlNode itemsNode = null;

            string ref_id = CMH.XmlHelper.GetAttributeValue(item_node, "", "ref_id");

            string category_name = CMH.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");

            //see if the item is already in the local document:
            itemNode = SelectItemNode(category_name, ref_id);

            if (itemNode != null)
            {
                //return the item node in the category:
                return itemNode;
            }

            //see if the category already exists:
            categoryNode = SelectCategoryNode(category_name);

            if (categoryNode == null)
            {
                //return a null item node -- we should never get here...
                return itemNode;
            }

            //see if the 'Items' node exists
            itemsNode = SelectItemsNode(category_name);

            if (itemsNode == null)
            {
                //create a child Items node:
                itemsNode = CMH.XmlHelper.CreateChildNode(categoryNode, "Items");

                if (itemsNode == null)
                {
                    //return a null item node -- we should never get here...
                    return itemNode;
                }
            }

            //copy the input item node into the current category node:
            itemNode = CMH.XmlHelper.CopyNode(item_node, itemsNode);

            return itemNode;
        }

        //this method adds the category specified by name to the
        //local (i.e. project) document
        internal XmlNode AddProjectCategory(string category_name)
        {
            // Returns the project category with the given name. When it is absent, it is created
            // together with an empty Items child. Null is returned only when a node cannot be
            // created, and nothing is saved to disk.
            XmlNode itemNode = null;
            XmlNode categoriesNode = null;
            XmlNode categoryNode = null;

            //see if a categories node exists:
            categoriesNode = SelectCategoriesNode();

            if (categoriesNode == null)
            {
                categoriesNode = CMH.XmlHelper.CreateChildNode(ProjectDocument, "Categories");

                if (categoriesNode == null)
                {
                    //return a null item node -- we should never get here...
                    return itemNode;
                }
            }

            //see if the category already exists:
            categoryNode = SelectCategoryNode(category_name);

            if (categoryNode == null)
            {
                //create a child category node:
                categoryNode = CMH.XmlHelper.CreateChildNode(categoriesNode, "Category");

                if (categoryNode != null)
                {
                    CMH.XmlHelper.AppendAttribute(categoryNode, "name", category_name);

                    CMH.XmlHelper.CreateChildNode(categoryNode, "Items");
                }
                else
                {
                    //return a null item node -- we should never get here...
                    return itemNode;
                }
            }

            return categoryNode;
        }

        internal string GetAdHocs()
        {
            // Builds an Adhocs document for the current item: a ref_id entry first, then one entry
            // for each field, all typed String. For example, ref_id 12 and a field height=3 give
            // the entries (ref_id, 12) and (height, 3). With no current item, shows a box and
            // returns an empty string.
            if (MainForm.CurrentItemSettings.CurrentItemNode == null)
            {
                MessageBox.Show("Current item not set");
                return "";
            }

            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<Adhocs></Adhocs>");

            string ref_id = CMH.XmlHelper.GetAttributeValue(MainForm.CurrentItemSettings.CurrentItemNode, "ref_id");

            XmlNode adhoc_node = CMH.XmlHelper.CreateChildNode(doc, "Adhoc");
            CMH.XmlHelper.AppendAttribute(adhoc_node, "name", "ref_id");
            CMH.XmlHelper.AppendAttribute(adhoc_node, "type", "String");
            CMH.XmlHelper.AppendAttribute(adhoc_node, "value", ref_id);

            XmlNodeList fieldNodes = SelectCurrentItemFieldNodes();

            foreach (XmlNode fieldNode in fieldNodes)
            {
                string name = CMH.XmlHelper.GetAttributeValue(fieldNode, "name");
                string value = CMH.XmlHelper.GetAttributeValue(fieldNode, "value");

                adhoc_node = CMH.XmlHelper.CreateChildNode(doc, "Adhoc");
                CMH.XmlHelper.AppendAttribute(adhoc_node, "name", name);
                CMH.XmlHelper.AppendAttribute(adhoc_node, "type", "String");
                CMH.XmlHelper.AppendAttribute(adhoc_node, "value", value);
            }

            return doc.OuterXml;
        }

        private XmlNodeList SelectCurrentItemFieldNodes()
        {
            string expr;

            XmlNodeList nodes = null;

            try
            {
                // The path starts with "/", so it is evaluated from the root of the owning
                // document, not from the current item node.
                expr = "/Item/Fields/Field";
                nodes = MainForm.CurrentItemSettings.CurrentItemNode.SelectNodes(expr);
            }
            catch
            {
            }

            return nodes;
        }

        internal bool SetComponentFolderPath(bool bChangeOnlyIfDifferent)
        {
            // The project root is found from the active design path by passing "_meta_info". A
            // root equal to the design path means the file is not in a project, which gives false.
            string active_design_path = SendMessage("GetActiveDesignFilePath");

            string project_folder = CMH.FileSystemHelper.GetProjectRoot(active_design_path, "_meta_info");

            if (project_folder == active_design_path)
            {
                //not in a project:
                return false;
            }

            // With bChangeOnlyIfDifferent set, an unchanged folder returns false so callers can
            // skip reloading. Otherwise the folder is stored, and true means it exists on disk. A
            // missing folder is still stored but returns false.
            if (bChangeOnlyIfDifferent)
            {
                string new_folder_path = project_folder + "\\landscp";

                if (new_folder_path == ComponentFolderPath)
                {
                    return false;
                }

                ComponentFolderPath = project_folder + "\\landscp";
            }
            else
            {
                ComponentFolderPath = project_folder + "\\landscp";
            }

            if (!Directory.Exists(ComponentFolderPath))
            {
                return false;
            }

            return true;
        }

        private XmlNode SelectCategoriesNode()
        {
            string expr;

            XmlNode node = null;

            try
            {
                // Exceptions, such as a null ProjectDocument, are swallowed and give null, the
                // same result as "not found".
                expr = @"/LandscapeProjectDocument/Categories";

                node = ProjectDocument.SelectSingleNode(expr);
            }
            catch
            {
            }
            return node;
        }

        private XmlNodeList SelectCategoryNodes()
        {
            XmlNodeList nodes = null;

            try
            {
                // Reads from the global catalogue. The other selectors here query the project
                // catalogue.
                nodes = GlobalDocument.SelectNodes(
                    @"/LandscapeGlobalDocument/Categories/Category");
            }
            catch
            {
            }

            return nodes;
        }

        private XmlNode SelectCategoryNode(string category_name)
        {
            string expr;

            XmlNode node = null;

            try
            {
                // category_name is placed inside single quotes in the XPath expression. A name
                // that contains a single quote breaks the expression, and the catch then returns
                // null.
                expr = @"/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']";

                node = ProjectDocument.SelectSingleNode(expr);
            }
            catch
            {
            }

            return node;
        }

        private XmlNode SelectItemsNode(string category_name)
        {
            string expr;

            XmlNode node = null;

            try
            {
                expr = @"/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']/Items";

                node = ProjectDocument.SelectSingleNode(expr);
            }
            catch
            {
            }

            return node;
        }

        private XmlNode SelectItemNode(string category_name, string ref_id)
        {
            string expr;

            XmlNode node = null;

            try
            {
                // Matches on both the category name and the item's ref_id, so the same ref_id in
                // two categories gives two separate project items.
                expr = @"/LandscapeProjectDocument/Categories/Category[@name='" + category_name + "']/Items";
                expr += "/Item[@ref_id='" + ref_id + "']";

                node = ProjectDocument.SelectSingleNode(expr);
            }
            catch
            {
            }

            return node;
        }

        internal bool ValidateSettingsName(string item_id)
        {
            // Looks up the global item by ref_id anywhere under Categories. It then checks that
            // the item's category has a SettingsGroup named by the item's settings_group
            // attribute, and that this group contains a Setting named by its setting_name
            // attribute.
            if (item_id.Length <= 0) return false;

            //get the Global.xml Item node:
            try
            {
                string expr = "//Categories/Category/Items/Item[@ref_id='" + item_id + "']";

                XmlNode itemNode = GlobalDocument.SelectSingleNode(expr);

                // An unknown ref_id gives a null itemNode. Reading its parent then throws into the
                // catch, so the result is false.
                XmlNode categoryNode = itemNode.ParentNode.ParentNode;

                string settings_group_name = CMH.XmlHelper.GetAttributeValue(itemNode, "settings_group");
                string setting_name = CMH.XmlHelper.GetAttributeValue(itemNode, "setting_name");

                if (setting_name.Length <= 0) return false;
                if (settings_group_name.Length <= 0) return false;

                expr = "./SettingsGroups/SettingsGroup[@name='" + settings_group_name + "']";
                expr += "/Setting[@name='" + setting_name + "']";

                XmlNode settingNode = categoryNode.SelectSingleNode(expr);

                if (settingNode != null) return true;

            }
            catch
            {
            }

            return false;
        }

        internal void ClearCommandState()
        {
            // Both state setters refresh the toolbar straight away, so MainForm must exist when
            // they are called.
            CurrentCommand = "";
            MainForm.RefreshToolbar();
        }

        internal void SetCommandState(string command_name)
        {
            CurrentCommand = command_name;
            MainForm.RefreshToolbar();
        }

        internal string GetBatchProcessorPath()
        {
            //look in the current folder first:

            string path = AssemblyFolderPath + "\\cm.batch.exe";

            // The copy next to the assembly wins over the registry entry.
            if (File.Exists(path))
            {
                return path;
            }

            //look in the registry second:
            try
            {
                // A missing key, a missing AppPath value or a path that does not exist are all
                // wrapped in one exception whose message begins with the not-found text. So this
                // method either returns an existing path or throws.
                RegistryKey key = Registry.LocalMachine.OpenSubKey(
                    "SOFTWARE\\DraleLin\\DraleLin.Batch");

                path = (string)key.GetValue("AppPath");

                if (File.Exists(path))
                {
                    return path;
                }

                throw new Exception("File not found (" + path + ")");
            }
            catch (Exception e)
            {
                string msg = "Batch processor not found in registry:\n\n";

                msg += e.Message;

                throw new Exception(msg);
            }
        }

        internal string GetMicroStationExePath()
        {
            //look in the MicroStation configuration variables:
            string msdir = SendMessage("ExpandConfigValue:MSDIR");

            //force a trailing \:
            if (!msdir.EndsWith("/") && !msdir.EndsWith("\\"))
            {
                msdir += "\\";
            }

            string path = msdir + "ustation.exe";

            if (File.Exists(path))
            {
                return path;
            }

            string power_path = msdir + "PowerGEOPAK.exe";

            if (File.Exists(power_path))
            {
                return power_path;
            }

            throw new Exception("MicroStation not found from MSDIR.\n\nFile not found: " + path);
        }

        internal bool SetSeedDgnFilePath()
        {
            SeedDgnFilePath = "";

            // Forward slashes are converted to backslashes first, so the backslash test below also
            // catches seed names written with "/".
            string design_seed_file = SendMessage("ExpandConfigValue:MS_DESIGNSEED");
            string seed_dirs = SendMessage("ExpandConfigValue:MS_SEEDFILES");

            design_seed_file = design_seed_file.Replace("/", @"\");
            seed_dirs = seed_dirs.Replace("/", @"\");

            //look for a fully qualified path first:
            string path = "";

            bool ok = false;

            //file name was fully qualified:
            if (design_seed_file.IndexOf("\\") >= 0)
            {
                path = design_seed_file;

                ok = File.Exists(path);

                if (ok)
                {
                    SeedDgnFilePath = path;
                    return true;
                }

                return false;
            }

            //single seed directory:
            if (seed_dirs.IndexOf(";") < 0)
            {
                path = seed_dirs;

                if (!path.EndsWith(@"\"))
                {
                    path += @"\";
                }

                path += design_seed_file;

                ok = File.Exists(path);

                if (ok)
                {
                    SeedDgnFilePath = path;
                    return true;
                }

                return false;
            }

            //multiple seed directories, need to loop over them in order:
            string[] dirs = seed_dirs.Split(';');

            ok = false;

            // Folders are checked in listed order and the first match wins. For example, D:\a;D:\b
            // checks D:\a\seed2d.dgn, then D:\b\seed2d.dgn.
            foreach (string dir in dirs)
            {
                path = dir;

                if (!path.EndsWith(@"\"))
                {
                    path += @"\";
                }

                path += design_seed_file;

                if (File.Exists(path))
                {
                    ok = true;
                    break;
                }
            }

            if (ok)
            {
                SeedDgnFilePath = path;
                return true;
            }

            return false;
        }

        internal bool CreateTemporaryDesignFile()
        {
            // TempFolderPath must already be set, with its trailing separator, because the file
            // name is appended directly.
            TempDgnFilePath = TempFolderPath + "Peltelin.Landscape.temp.dgn";

            bool ok = SetSeedDgnFilePath();

            if (!ok) return false;

            try
            {
                // The seed file overwrites any earlier temp file. A missing seed or a failed copy
                // gives false.
                System.IO.File.Copy(SeedDgnFilePath, TempDgnFilePath, true);
            }
            catch
            {
                return false;
            }

            return true;
        }

        internal Point GetMainFormLocation()
        {
            // Returns the toolbar position relative to MicroStationClientAreaOrigin. For example,
            // a toolbar at 300,200 with origin 100,50 gives 200,150. A null toolbar or a failed
            // host call gives 0,0, and a coordinate that cannot be parsed becomes 0 on its own.
            if (MainForm == null)
            {
                return new Point(0, 0);
            }

            string[] tokens;
            string tmp;
            int x, y;

            try
            {
                tmp = SendMessage("GetWindowLocation:" + MainForm.Handle.ToString());
                tokens = tmp.Split(',');
            }
            catch
            {
                return new Point(0, 0);
            }

            x = 0;

            try
            {
                x = int.Parse(tokens[0]);
            }
            catch
            {
            }

            y = 0;

            try
            {
                y = int.Parse(tokens[1]);
            }
            catch
            {
            }

            try
            {
                x = x - MicroStationClientAreaOrigin.X;
                y = y - MicroStationClientAreaOrigin.Y;
            }
            catch
            {
                x = 0;
                y = 0;
            }

            return new System.Drawing.Point(x, y);
        }

        internal void SetMainFormLocation(int x, int y)
        {
            // Reverses GetMainFormLocation by adding the origin back, so a value read there and
            // passed here puts the toolbar where it was.
            if (MainForm == null)
            {
                return;
            }

            try
            {
                x = x + MicroStationClientAreaOrigin.X;
                y = y + MicroStationClientAreaOrigin.Y;
            }
            catch
            {
                x = 0;
                y = 0;
            }

            try
            {
                MainForm.SetDesktopLocation(x, y);
            }
            catch
            {
            }
        }

        internal void ShowChildForm(object form_object)
        {
            // form_object must be a Form. Any other object becomes null, and the handle access on
            // the next line then throws.
            ChildForm = form_object as System.Windows.Forms.Form;

            SendMessage("SetAppWindowOwned:" + ChildForm.Handle.ToString());

            // The child is placed 15 pixels right of the toolbar and a third of the toolbar's
            // height down. For example, a toolbar at 200,150 that is 90 high puts the child at
            // 215,180.
            Point p = GetMainFormLocation();

            p.X = p.X + 15;

            p.Y = p.Y + MainForm.Size.Height / 3;

            ChildForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            ChildForm.Location = p;

            ChildForm.Show();
        }

        internal void MainFormActivated()
        {
            // When the visible toolbar is activated, focus passes first to an open child form and
            // then to an open message box. If both are open, the message box ends up with focus.
            if (MainForm != null)
            {
                if (MainForm.Visible)
                {
                    if ((ChildForm != null) && (ChildForm.Visible))
                    {
                        ChildForm.Focus();
                    }

                    if ((MessageBoxEx != null) && (MessageBoxEx.Visible))
                    {
                        MessageBoxEx.Focus();
                    }
                }
            }
        }

        internal void ChildFormActivated()
        {
            // Keeps an open message box in front of the child form when the child is activated.
            if ((ChildForm != null) && (ChildForm.Visible))
            {
                if ((MessageBoxEx != null) && (MessageBoxEx.Visible))
                {
                    MessageBoxEx.Focus();
                }
            }
        }

        internal void ChildFormClosed()
        {
            ChildForm = null;

            // MainForm must still exist. The toolbar is resized by one pixel and then back, which
            // leaves its size unchanged but puts it through two resizes.
            Size s = MainForm.Size;

            int w = s.Width;
            int h = MainForm.Size.Height;

            MainForm.Size = new System.Drawing.Size(w + 1, h + 1);

            MainForm.Size = new System.Drawing.Size(w, h);
        }

        internal Point GetMicroStationClientAreaOrigin()
        {
            // Shows a borderless 10x10 form at 0,0, makes it owned by the host, and takes the
            // position the host reports for it as the client-area origin. Any failure leaves the
            // affected coordinate, or the whole result, at 0.
            System.Drawing.Point p = new Point(0, 0);

            System.Windows.Forms.Form f;

            try
            {
                f = new System.Windows.Forms.Form();
                f.FormBorderStyle = FormBorderStyle.None;
                f.Size = new System.Drawing.Size(10, 10);
                f.StartPosition = FormStartPosition.Manual;
                f.Location = new System.Drawing.Point(0, 0);
            }
            catch
            {
                return p;
            }

            string tmp;
            string[] tokens;
            int x, y;

            try
            {
                f.Show();

                SendMessage("SetAppWindowOwned:" + f.Handle.ToString());

                tmp = SendMessage("GetWindowLocation:" + f.Handle.ToString());

                tokens = tmp.Split(',');

                x = 0;

                try
                {
                    x = int.Parse(tokens[0]);
                }
                catch
                {
                }

                y = 0;

                try
                {
                    y = int.Parse(tokens[1]);
                }
                catch
                {
                }

                p.X = x;
                p.Y = y;
            }
            catch
            {
            }

            try
            {
                // The probe form is only hidden here, after its position has been read.
                f.Hide();
                f = null;
            }
            catch
            {
            }

            return p;
        }

        internal string SendMessage(string message)
        {
            // Every host query in this class goes through here, and callers treat an empty reply
            // as "no result".
            if (Messaging == null)
            {
                return "";
            }

            return Messaging.SendMessage(message);
        }

        internal void PostMessage(string message)
        {
            // Unlike SendMessage, returns nothing to the caller. Does nothing before Startup.
            if (Messaging == null)
            {
                return;
            }

            Messaging.PostMessage(message);
        }

        internal void ShowMessageBox(string message)
        {
            // The shorter overloads fill in defaults: OK button, asterisk icon, the fixed caption
            // and default button 1.
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        internal void ShowMessageBox(string message, MessageBoxIcon icon)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, icon);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, "Peltelin.Landscape", buttons, icon, 1);
        }

        internal string ShowMessageBox(string message, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            return ShowMessageBox(message, "Peltelin.Landscape", buttons, icon, default_button);
        }

        internal string ShowMessageBox(string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return ShowMessageBox(message, caption, buttons, icon, 1);
        }

        internal string ShowQuestionBox(string message, string caption, MessageBoxButtons buttons)
        {
            return ShowMessageBox(message, caption, buttons, MessageBoxIcon.Question, 1);
        }

        internal void ShowWarningBox(string message)
        {
            ShowMessageBox(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }

        internal void ShowExceptionBox(Exception ex)
        {
            try
            {
                // If showing the styled warning throws, a plain box shows the same message and
                // stack trace.
                ShowWarningBox(ex.Message + "\n\n" + ex.StackTrace);
            }
            catch
            {
                MessageBox.Show(ex.Message + "\n\n" + ex.StackTrace);
            }
        }

        internal string ShowMessageBox(
                string message, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, int default_button)
        {
            string response = "";

            try
            {
                // Builds the custom box and returns the clicked result as a string. MessageBoxEx
                // is held in the field while the box is shown, so the activation handlers above
                // can bring it to the front.
                MessageBoxEx = null;

                MessageBoxEx = BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExManager.CreateMessageBox(null);

                MessageBoxEx.Caption = caption;
                MessageBoxEx.Text = message;

                MessageBoxEx.AddButtons(buttons);

                MessageBoxEx.SetDefaultButton(default_button);

                try
                {
                    // The standard icon is mapped to the custom icon type by its name. A name with
                    // no match falls back to Information.
                    object o = Enum.Parse(typeof(BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon), icon.ToString());
                    MessageBoxEx.Icon = (BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon)o;
                }
                catch
                {
                    MessageBoxEx.Icon = BRIVABEX.Dialogs.MessageBoxEx.MessageBoxExIcon.Information;
                }

                MessageBoxEx.SetApplicationObject(this);

                MessageBoxEx.DoLayout();

                int x = 0;
                int y = 0;

                // The box is centred over the visible child form, 55 pixels below its top, or
                // otherwise over the toolbar, 15 pixels above its top. For example, a toolbar at x
                // 300 and 400 wide, with a box 200 wide, gives x 400.
                if ((ChildForm != null) && (ChildForm.Visible))
                {
                    x = ChildForm.Location.X + ChildForm.Width / 2 - MessageBoxEx.Width / 2;
                    y = ChildForm.Location.Y + 55;
                }
                else
                {
                    x = MainForm.Location.X + MainForm.Width / 2 - MessageBoxEx.Width / 2;
                    y = MainForm.Location.Y - 15;
                }

                MessageBoxEx.Location = new System.Drawing.Point(x, y);

                response = MessageBoxEx.Show();
            }
            catch
            {
                // If anything above throws, for example when there is no toolbar, a standard
                // MessageBox is shown and its DialogResult name, such as OK, is returned.
                DialogResult d = MessageBox.Show(message, caption, buttons, icon);

                response = d.ToString();
            }

            // Cleared after the box closes, so the activation handlers stop focusing it.
            MessageBoxEx = null;
            
            return response;
        }

        #endregion

    }
}
