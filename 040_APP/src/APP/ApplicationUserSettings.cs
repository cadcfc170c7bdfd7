/*
 * Loads, queries and writes a per-user XML settings file for the UI. The constructor calls
 * LoadSettingsDocument, which builds the path with SetDocPath and keeps the parsed file in Doc.
 * Doc is left null when the file is absent or fails to load, and the constructor then writes the
 * path and the whole document to the startup log. The getters read from Doc by XPath, return null
 * or false when Doc or the node is missing, and leave their ref arguments unchanged whenever they
 * return false. Save builds a fresh document from an embedded template, fills it from the live
 * application state and writes it to DocPath, the same path that ShowSettingsDocument and Delete
 * use.
 */
using System;
using System.Xml;
using System.Windows.Forms;
using System.Drawing;
using BRIVABEX.Helpers;

namespace APP
{
    /// <summary>
    /// Doc is null whenever no file was loaded, and each getter checks that before running any
    /// XPath query.
    /// </summary>
    internal class ApplicationUserSettings
    {
        internal APP.Application App = null;
        internal XmlDocument Doc = null;
        /// <summary>
        /// Stays empty until SetDocPath runs. The constructor runs it through LoadSettingsDocument,
        /// so Save, Delete and ShowSettingsDocument use the path computed at construction unless
        /// the path is built again.
        /// </summary>
        internal string DocPath = "";

        //--------------------------------------------------------------------------------------

        internal ApplicationUserSettings(APP.Application app)
        {
            // App must be set before loading, because SetDocPath and the load read App.Settings
            // and App.CadPlatform and call App.SendMessage.
            App = app;

            //-- Load the Settings Document or default to null if not found.
            LoadSettingsDocument();

            //-- Log the User Settings and Document Path.
            App.AppendToStartupLog("Settings File Path: ");
            // A missing file and a load exception both leave Doc null, so both are logged as
            // "{File Not Found}" with no path.
            if (Doc != null) App.AppendToStartupLog(DocPath + "\r\n\r\n");
            else App.AppendToStartupLog("{File Not Found}\r\n\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- Start of Settings Document\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            // The whole document goes into the log as one line of OuterXml between the banners;
            // when Doc is null, nothing appears between them.
            if (Doc != null) App.AppendToStartupLog(Doc.OuterXml + "\r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n");
            App.AppendToStartupLog("-- End of Settings Document \r\n");
            App.AppendToStartupLog("--------------------------------------------------------------------------------------\r\n\r\n");
        }

        //--------------------------------------------------------------------------------------

        internal void SetDocPath()
        {
            //-- Set the Settings File Name.
            DocPath = "";
            // An empty user settings folder falls back to App.TempFolderPath. The folder string is
            // joined directly to the file name, so it needs a trailing separator for the file to
            // land inside that folder.
            DocPath = App.Settings.GetUserSettingsFolder();
            if (DocPath == "") DocPath = App.TempFolderPath;
            string workspace = App.Settings.GetWorkspaceName();
            // The workspace name becomes a file name prefix, which gives each workspace its own
            // file. With workspace "Civil" and platform "acad", the name is
            // "Civil.bradelio.ui.acad.xml".
            if (workspace.Length > 0) DocPath = DocPath + workspace + ".";
            // A non-empty App.CadPlatform wins. Otherwise IsMicroStation selects "ustn", and
            // anything else gets "acad". For example, with no workspace, platform "" and
            // MicroStation, the name is "bradelio.ui.ustn.xml".
            if (App.CadPlatform.Length > 0)
                DocPath = DocPath + "bradelio.ui." + App.CadPlatform + ".xml";
            else if (App.IsMicroStation)
                DocPath = DocPath + "bradelio.ui.ustn.xml";
            else DocPath = DocPath + "bradelio.ui.acad.xml";
        }

        //--------------------------------------------------------------------------------------

        internal void LoadSettingsDocument()
        {
            //-- Load the User Settings Document.
            try
            {
                // SetDocPath runs inside the try, so an exception while building the path is shown
                // like a load error and ends with Doc null.
                SetDocPath();

                // When the file does not exist, control skips to the end and Doc is set to null
                // without any message.
                if (System.IO.File.Exists(DocPath))
                {
                    //-- Open File and Get Components Nodes.
                    Doc = new XmlDocument();
                    // A null XmlResolver stops Load from fetching external DTDs or entities that
                    // the file refers to.
                    Doc.XmlResolver = null;
                    Doc.Load(DocPath);

                    //-- Set the Application Window Option.
                    string xpath = "/UserSettings/Components/AppWindow";
                    // The text is forwarded to the host unparsed as "SetApplicationWindow:" plus
                    // whatever GetInnerText returns. This happens on every successful load.
                    string hwnd = XmlHelper.GetInnerText(Doc, xpath);
                    App.SendMessage("SetApplicationWindow:" + hwnd);

                    //-- Done.
                    return;
                }
            }
            catch (Exception ex)
            {
                // Execution then falls through to set Doc to null. A file that fails to parse, or
                // a SendMessage that throws after a good parse, is therefore treated the same as
                // no file.
                MessageBox.Show("Exception ocurred when trying to load settings document:\n\n" + ex.Message);
            }

            //-- Set Doc to null if user settings not found.
            Doc = null;
        }

        //--------------------------------------------------------------------------------------

        internal XmlNode GetToolbarNode(string name)
        {
            // Returns null both when no document is loaded and when no Toolbar has a matching
            // name. If names repeat, SelectSingleNode returns the first match in document order.
            if (Doc == null) return null;
            // The name is placed between single quotes in the XPath. A name containing an
            // apostrophe makes the expression invalid, and SelectSingleNode then throws.
            string xpath = "/UserSettings/Components/Toolbars/Toolbar[@name='" + name + "']";
            return Doc.SelectSingleNode(xpath);
        }

        //--------------------------------------------------------------------------------------

        internal XmlNode GetTreeViewNode(string name)
        {
            // Same lookup as GetToolbarNode, with the same null results and quoting rule, but
            // under TreeViews.
            if (Doc == null) return null;
            string xpath = "/UserSettings/Components/TreeViews/TreeView[@name='" + name + "']";
            return Doc.SelectSingleNode(xpath);
        }

        //--------------------------------------------------------------------------------------

        internal bool GetKeyinEnabledStatus(ref bool status)
        {
            // The return value only says whether a document was loaded. status is then true only
            // when the KeyinWindow text is exactly "1", so "true" or "0" both give false.
            if (Doc == null) return false;
            string xpath = "/UserSettings/Components/KeyinWindow";
            if (XmlHelper.GetInnerText(Doc, xpath) == "1")
                status = true;
            else
                status = false;
            return true;
        }

        //--------------------------------------------------------------------------------------

        internal bool GetSettingValueAsBool(string setting_name, ref bool setting_value)
        {
            // The outer try turns any exception into a false return, including an invalid XPath
            // built from setting_name. setting_name is a path under the root, so "ShowShortcuts"
            // gives "/UserSettings/ShowShortcuts".
            try
            {
                //-- If the settings document is null, return false.
                if (Doc == null) return false;

                //-- Get the setting node value.
                string xpath = "/UserSettings/" + setting_name;
                XmlNode setting_node = Doc.SelectSingleNode(xpath);
                if (setting_node == null) return false;
                // Trimming lets " 1 " count as "1". A node that is present but empty returns
                // false, the same as a missing node.
                string value = setting_node.InnerText.Trim();
                if (value == "") return false;

                //-- Parse value manually in case we want to support
                //-- values other than True/False.
                if (value == "1") { setting_value = true; return true; }
                // "1" and "0" are checked first because bool.Parse rejects them. Parse accepts
                // "true" or "False" in any case. Other text such as "yes" throws, the inner catch
                // swallows it, and the method returns false with setting_value unchanged.
                if (value == "0") { setting_value = false; return true; }

                //-- Try parsing again.
                try
                {
                    setting_value = bool.Parse(value);
                    return true;
                }
                catch { }
            }
            catch { }

            //-- Failure.
            return false;
        }

        //--------------------------------------------------------------------------------------

        internal string GetActiveToolbarsList()
        {
            // Returns null without a document; otherwise returns the trimmed "active" attribute of
            // the Toolbars element. Splitting the list is left to callers.
            if (Doc == null) return null;
            string xpath = "/UserSettings/Components/Toolbars";
            string list = XmlHelper.GetAttributeValue(Doc, xpath, "active");
            return list.Trim();
        }

        //--------------------------------------------------------------------------------------

        internal bool GetTabListFormSettings(ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            // The two form getters differ only in the element path they pass to GetFormSettings.
            string xpath = "/UserSettings/Components/TabList";
            return GetFormSettings(xpath, ref x, ref y, ref w, ref h, ref visible);
        }

        //--------------------------------------------------------------------------------------

        internal bool GetBrowserFormSettings(ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            string xpath = "/UserSettings/Components/Browser";
            return GetFormSettings(xpath, ref x, ref y, ref w, ref h, ref visible);
        }

        //--------------------------------------------------------------------------------------

        private bool GetFormSettings(string xpath, ref int x, ref int y, ref int w, ref int h, ref bool visible)
        {
            //-- If the Settings Document is null, return failure.
            if (Doc == null) return false;

            //-- Get the tool Component Node.
            XmlNode tool_node = Doc.SelectSingleNode(xpath);
            // A missing element returns false before any ref value is touched, so the caller's
            // preset values survive.
            if (tool_node == null) return false;

            //-- Get the Attributes.
            x = XmlHelper.GetAttributeValueAsInt(tool_node, "x", x);
            // Each coordinate's incoming value is passed as the helper's default argument. The
            // caller's preset therefore serves as the fallback for x, y, w and h.
            y = XmlHelper.GetAttributeValueAsInt(tool_node, "y", y);
            w = XmlHelper.GetAttributeValueAsInt(tool_node, "w", w);
            h = XmlHelper.GetAttributeValueAsInt(tool_node, "h", h);
            // Unlike the coordinates, visible gets a fixed false default rather than its incoming
            // value.
            visible = XmlHelper.GetAttributeValueAsBool(tool_node, "visible", false);
            // Returns true as soon as the element exists, even when it has none of these
            // attributes.
            return true;
        }

        //--------------------------------------------------------------------------------------

        internal void ShowSettingsDocument()
        {
            //-- Open the settings document if it exists.
            try
            {
                //-- If the settings document doesn't exist, save and load the default.
                if (System.IO.File.Exists(DocPath) == false) Save();

                //-- If the settings document now exists, open it.
                if (System.IO.File.Exists(DocPath)) App.Run(DocPath);
            }
            catch (Exception ex)
            {
                // Save shows its own message on failure and returns quietly when App.Settings.Doc
                // is null, so the second existence check can still fail and nothing opens. Only
                // exceptions from the file checks or App.Run reach this handler.
                MessageBox.Show("Unable to show user settings document.    \n" + DocPath + "\n\n" + ex.Message);
            }
        }

        //--------------------------------------------------------------------------------------

        internal void Delete()
        {
            //-- Delete if it exists.
            if (System.IO.File.Exists(DocPath))
                System.IO.File.Delete(DocPath);
        }

        //--------------------------------------------------------------------------------------

        internal void Save()
        {
            //-- Save the User Settings to an XML file.
            try
            {
                //-- If the global settings document is null, exit.
                if (App.Settings.Doc == null) return;

                //-- Get the UserSettings template file that we will save to.
                string xml = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource(
                        "bradelio.ui.APP.Resources.UserSettings.xml");
                // Every save starts from the embedded template, not from Doc. Anything in the old
                // file that Save does not write back is lost, and Doc itself is not refreshed
                // afterwards.
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(xml);

                //-- Set the Show Shortcuts flag.
                string xpath = "/UserSettings/ShowShortcuts";
                // Flags are written as "1" or "0", the forms that GetSettingValueAsBool checks
                // before falling back to bool.Parse.
                if (App.ShowShortcuts) XmlHelper.SetInnerText(doc, xpath, "1");
                else XmlHelper.SetInnerText(doc, xpath, "0");

                //-- Set the Use Autohide flag.
                xpath = "/UserSettings/UseAutohide";
                if (App.UseAutohide) XmlHelper.SetInnerText(doc, xpath, "1");
                else XmlHelper.SetInnerText(doc, xpath, "0");

                //-- If microstation, save key-in and app window properties settings
                //-- that were retreived from the COM AddIn side.
                if (App.IsMicroStation)
                {
                    // Both values come back from the host as strings and are stored verbatim. On
                    // the next load, AppWindow is sent back through SetApplicationWindow, and
                    // GetKeyinEnabledStatus reads KeyinWindow as enabled only when it is "1".
                    string app_hwnd = App.SendMessage("GetApplicationWindow");
                    xpath = "/UserSettings/Components/AppWindow";
                    XmlHelper.SetInnerText(doc, xpath, app_hwnd);

                    string keyin_flag = App.SendMessage("GetKeyinEnabledFlag");
                    xpath = "/UserSettings/Components/KeyinWindow";
                    XmlHelper.SetInnerText(doc, xpath, keyin_flag);
                }
                else
                {
                    //-- Set to Default.
                    xpath = "/UserSettings/Components/AppWindow";
                    // Hosts other than MicroStation store "0" for both, which
                    // GetKeyinEnabledStatus reads as disabled.
                    XmlHelper.SetInnerText(doc, xpath, "0");
                    xpath = "/UserSettings/Components/KeyinWindow";
                    XmlHelper.SetInnerText(doc, xpath, "0");
                }

                //-- Save Browser Settings.
                try
                {
                    // The position is stored relative to the application window through
                    // GetRelativeLocation, while width and height come straight from the form.
                    Point p = App.GetRelativeLocation(App.Browser);
                    int x = p.X;
                    int y = p.Y;
                    int w = App.Browser.Width;
                    int h = App.Browser.Height;
                    bool visible = false;
                    // With autohide on, visible is saved as false whatever the form's current
                    // state. With autohide off and the browser shown, it is saved as true.
                    if (!App.UseAutohide && App.Browser.Visible) visible = true;
                    xpath = "/UserSettings/Components/Browser";
                    XmlNode node1 = doc.SelectSingleNode(xpath);
                    // If the template has no Browser element, nothing is written. Any exception in
                    // this block is swallowed, so the rest of the save still runs.
                    if (node1 != null)
                    {
                        XmlHelper.SetAttributeValue(node1, "x", x.ToString());
                        XmlHelper.SetAttributeValue(node1, "y", y.ToString());
                        XmlHelper.SetAttributeValue(node1, "w", w.ToString());
                        XmlHelper.SetAttributeValue(node1, "h", h.ToString());
                        // visible.ToString() writes "True" or "False", which GetFormSettings reads
                        // back with GetAttributeValueAsBool.
                        XmlHelper.SetAttributeValue(node1, "visible", visible.ToString());
                    }
                }
                catch { }

                //-- Save TabList Settings.
                try
                {
                    // Same steps as the browser block, with the same relative position, autohide
                    // rule and swallowed exceptions.
                    Point p = App.GetRelativeLocation(App.TabList);
                    int x = p.X;
                    int y = p.Y;
                    int w = App.TabList.Width;
                    int h = App.TabList.Height;
                    bool visible = false;
                    if (!App.UseAutohide && App.TabList.Visible) visible = true;
                    xpath = "/UserSettings/Components/TabList";
                    XmlNode node1 = doc.SelectSingleNode(xpath);
                    if (node1 != null)
                    {
                        XmlHelper.SetAttributeValue(node1, "x", x.ToString());
                        XmlHelper.SetAttributeValue(node1, "y", y.ToString());
                        XmlHelper.SetAttributeValue(node1, "w", w.ToString());
                        XmlHelper.SetAttributeValue(node1, "h", h.ToString());
                        XmlHelper.SetAttributeValue(node1, "visible", visible.ToString());
                    }
                }
                catch { }

                //-- Get the Toolbars Parent Node for saving Toolbar Node properties.
                xpath = "/UserSettings/Components/Toolbars";
                // New Toolbar elements are appended after any children the template already has
                // here. GetToolbarNode later returns the first Toolbar whose name matches.
                XmlNode node = doc.SelectSingleNode(xpath);

                //-- Save all toolbar form settings.
                foreach (object o in App.Toolbars.ToolbarForms)
                {
                    // Each toolbar has its own try, so an entry that fails the cast or throws is
                    // skipped while the others are still saved.
                    try
                    {
                        //-- Cast as a ToolbarForm type.
                        APP.Bradelio.Toolbars.ToolbarForm toolbar_form =
                                (APP.Bradelio.Toolbars.ToolbarForm)o;

                        //-- If the toolbar is active, get the anchored position to save.
                        string anchor = toolbar_form.ToolbarAnchor;
                        // An inactive toolbar keeps its stored ToolbarX, ToolbarY and anchor. An
                        // active one replaces them with its anchored location, and
                        // GetAnchoredLocation can also change anchor through the ref argument.
                        int x = toolbar_form.ToolbarX;
                        int y = toolbar_form.ToolbarY;
                        // Because of ToUpper, "true", "True" and "TRUE" all count as active. The
                        // original string is still written as-is into the active attribute.
                        if (toolbar_form.ToolbarActive.ToUpper() == "TRUE")
                        {
                            Point p = toolbar_form.GetAnchoredLocation(ref anchor);
                            x = p.X;
                            y = p.Y;
                        }

                        //-- Create the toolbar xml node.
                        XmlNode toolbar_node = XmlHelper.CreateChildNode(node, "Toolbar");
                        // name, color, opacity and active are copied from the form's string
                        // properties without conversion. Only x and y are formatted from integers.
                        XmlHelper.AppendAttribute(toolbar_node, "name", toolbar_form.ToolbarName);
                        XmlHelper.AppendAttribute(toolbar_node, "anchor", anchor);
                        XmlHelper.AppendAttribute(toolbar_node, "x", x.ToString());
                        XmlHelper.AppendAttribute(toolbar_node, "y", y.ToString());
                        XmlHelper.AppendAttribute(toolbar_node, "color", toolbar_form.ToolbarColor);
                        XmlHelper.AppendAttribute(toolbar_node, "opacity", toolbar_form.ToolbarOpacity);
                        XmlHelper.AppendAttribute(toolbar_node, "active", toolbar_form.ToolbarActive);
                    }
                    catch
                    {
                    }
                }

                //-- Get the TreeViews node for saving the TreeView Nodes settings.
                xpath = "/UserSettings/Components/TreeViews";
                // TreeView elements are appended under this template element, the parent that
                // GetTreeViewNode searches.
                XmlNode tree_node = doc.SelectSingleNode(xpath);

                //-- Save all the TreeViewForm settings.
                foreach (object o in App.TreeViews.TreeViewForms)
                {
                    // This loop uses "as" instead of a cast, so an object that is not a
                    // TreeViewForm becomes null. The first property access then throws, this try
                    // catches it, and that entry is skipped.
                    try
                    {
                        //-- Cast as a TreeViewForm type.  Object may be a
                        //-- user control instead.
                        APP.Bradelio.TreeViews.TreeViewForm tree_form =
                                o as APP.Bradelio.TreeViews.TreeViewForm;

                        //-- Get the TreeView location and size.
                        Point p = tree_form.TreeViewLocation;
                        // An inactive tree view saves its stored TreeViewLocation, TreeViewSize
                        // and TreeViewVisible unchanged.
                        Size s = tree_form.TreeViewSize;
                        bool visible = tree_form.TreeViewVisible;
                        int x = p.X;
                        int y = p.Y;
                        int w = s.Width;
                        int h = s.Height;

                        //-- If the tree form is active, get the anchored
                        //-- width and size from relative point to app window.
                        if (tree_form.TreeViewActive.ToUpper() == "TRUE")
                        {
                            // An active tree view instead saves its live position relative to the
                            // application window and its live size. visible follows the same
                            // autohide rule as the browser, so with autohide off and the form
                            // shown it is saved as "True".
                            p = App.GetRelativeLocation(tree_form);
                            x = p.X;
                            y = p.Y;
                            w = tree_form.Width;
                            h = tree_form.Height;
                            visible = false;
                            if (!App.UseAutohide && tree_form.Visible) visible = true;
                        }

                        //-- Create the tree view xml node.
                        XmlNode tv_node = XmlHelper.CreateChildNode(tree_node, "TreeView");
                        // The active attribute keeps the form's own string, while visible is
                        // always written as bool.ToString().
                        XmlHelper.AppendAttribute(tv_node, "name", tree_form.TreeViewName);
                        XmlHelper.AppendAttribute(tv_node, "x", x.ToString());
                        XmlHelper.AppendAttribute(tv_node, "y", y.ToString());
                        XmlHelper.AppendAttribute(tv_node, "w", w.ToString());
                        XmlHelper.AppendAttribute(tv_node, "h", h.ToString());
                        XmlHelper.AppendAttribute(tv_node, "active", tree_form.TreeViewActive);
                        XmlHelper.AppendAttribute(tv_node, "visible", visible.ToString());
                    }
                    catch { }
                }

                //-- Save Document.
                doc.Save(DocPath);
            }
            catch (Exception ex)
            {
                // Any exception outside the per-item try blocks ends the save here with this
                // message. Examples are a template that fails to load or a failure to write
                // DocPath.
                MessageBox.Show("Unable to save user settings.\n\n" + ex.Message);
            }
        }
    }
}
