/*
 * Loads, creates and saves button XML documents, and keeps the tree node and the field panel in
 * step with each other. Loading checks that the root element is /Button, records DocPath and
 * DocRootPath, loads that root's images folder, and builds one root node from the /Button
 * attributes. Saving reverses this: BuildTreeViewXmlDocument copies the node's fields into a fresh
 * copy of an embedded template, signs it through App.Licensing, and writes it to disk. The same
 * XML serves as the change baseline: SavedTreeViewXml is recorded after each load or save, and
 * IsModified compares it against a freshly built document.
 */
namespace APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel
{
    using System;
    using System.IO;
    using System.Windows.Forms;
    using System.Xml;

    using BRIVABEX.Helpers;
    using DevComponents.DotNetBar;
    using DevComponents.Editors;
    using DevComponents.AdvTree;


    internal partial class ButtonEditorPanel
    {
        #region Functions ...

            /// <summary>
            /// This builds a full document, signing included, on every call. Any edit that reaches
            /// the node through SynchTreeView_Button changes the output and returns true.
            /// </summary>
            internal override Boolean IsModified()
            {
                XmlDocument         xmldoc;

                xmldoc = new XmlDocument();
                BuildTreeViewXmlDocument(xmldoc);

                if (xmldoc.OuterXml == SavedTreeViewXml) { return false; }
                return true;
            }

        #endregion


        #region File New ...

            internal override void FileNew()
            {
                ButtonItemTreeNode      ButtonNode;

                try
                {
                    // Clearing DocPath sends a later FileSave to FileSaveAs. Passing an empty root
                    // to LoadImagesFolder resets the folder image set.
                    Doc                             = null;
                    DocPath                         = "";
                    DocRootPath                     = "";

                    App.Images.LoadImagesFolder("");

                    treeView1.Nodes.Clear();

                    ButtonNode                       = new ButtonItemTreeNode();
                    ButtonNode.miType                = "Button";
                    ButtonNode.Text                  = "Untitled";
                    ButtonNode.ImageIndex            = 0;
                    ButtonNode.SelectedImageIndex    = 0;

                    treeView1.Nodes.Add(ButtonNode);

                    ButtonNode.Select();
                    treeView1.Focus();
                    // Called directly so the panel shows the new node even if selecting it did not
                    // raise AfterSelect.
                    SynchUserPanel();

                    App.Editor.Text = "Button Editor - Untitled";
                }
                catch (Exception err)
                {
                    MessageBox.Show(err.Message);
                }
            }

        #endregion


        #region File Open ...

            internal override void FileOpen()
            {
                try
                {
                    string              path;
                    string              file;

                    // With no document open, the dialog starts in the application root folder.
                    // Otherwise it starts from the current document path, with that file's name
                    // already filled in.
                    if (DocPath == "")
                    {
                        path = App.RootFolderPath;
                        file = "";
                    }
                    else
                    {
                        path = DocPath.Trim();
                        file = Path.GetFileName(DocPath);
                    }
                    // Forward slashes become backslashes so the dialog receives a Windows-style
                    // directory path.
                    path = path.Replace("/", @"\");

                    openFileDialog1.Title            = "Select Button XML File";
                    openFileDialog1.InitialDirectory = path;
                    openFileDialog1.FileName         = file;
                    openFileDialog1.Filter           = "Button Files (*.xml)|*.xml|All Files (*.*)|*.*";
                    openFileDialog1.FilterIndex      = 0;
                    openFileDialog1.CheckFileExists  = true;
                    openFileDialog1.CheckPathExists  = true;
                    openFileDialog1.Multiselect      = false;
                    openFileDialog1.ValidateNames    = true;
                    openFileDialog1.ShowHelp         = false;
                    openFileDialog1.ShowReadOnly     = false;

                    // Cancel leaves the current document and tree untouched.
                    if (openFileDialog1.ShowDialog() != DialogResult.Cancel)
                    {
                        LoadButtonFile(openFileDialog1.FileName);
                    }
                }
                catch (Exception err)
                {
                    MessageBox.Show(err.Message);
                }
            }

        #endregion


        #region File Save ...

            internal override void FileSave()
            {
                try
                {
                    // A document that has never been saved, such as one from FileNew, is sent to
                    // Save As so the user can choose a path.
                    if (DocPath == "")
                    {
                        FileSaveAs();
                        return;
                    }
                    SaveButtonFile(DocPath);
                }
                catch (Exception err)
                {
                    MessageBox.Show(err.Message);
                }
            }

        #endregion


        #region File Save As ...

            internal override void FileSaveAs()
            {
                try
                {
                    string              path;
                    string              file;

                    if (DocPath == "")
                    {
                        path = App.RootFolderPath;
                        file = "";
                    }
                    else
                    {
                        path = DocPath.Trim();
                        file = Path.GetFileName(DocPath);
                    }
                    path = path.Replace("/", @"\");

                    saveFileDialog1.Title            = "Save Button Xml File As...";
                    saveFileDialog1.Filter           = "Button Files (*.xml)|*.xml|All Files (*.*)|*.*";
                    saveFileDialog1.FilterIndex      = 0;
                    saveFileDialog1.InitialDirectory = path;
                    saveFileDialog1.FileName         = file;

                    if (saveFileDialog1.ShowDialog() != DialogResult.Cancel)
                    {
                        SaveButtonFile(saveFileDialog1.FileName);
                    }
                }
                catch (Exception err)
                {
                    MessageBox.Show(err.Message);
                }
            }

        #endregion


        #region Load Button File ...

            internal void LoadButton(string buttonfile_path)
            {
                // An empty path starts a blank "Untitled" button instead of opening a file.
                if (buttonfile_path == "")
                {
                    FileNew();
                    return;
                }
                LoadButtonFile(buttonfile_path);

            }

            internal void LoadButtonFile(string buttonfile_path)
            {
                XmlDocument         xmldoc;

                try
                {
                    // A missing file returns before the baseline and tab are refreshed. The
                    // previous document stays as it was.
                    if (!File.Exists(buttonfile_path))
                    {
                        MessageBox.Show("File doesn't exist: " + buttonfile_path);
                        return;
                    }

                    Doc = new XmlDocument();
                    Doc.Load(buttonfile_path);

                    // The root element must be named Button. This check runs before DocPath
                    // changes, so a wrong file does not replace the remembered path.
                    if (Doc.SelectSingleNode("/Button") == null)
                    {
                        MessageBox.Show("Not a Button file: \n\n" + buttonfile_path, "Bradelio UI");
                        return;
                    }

                    DocPath = buttonfile_path;
                    // The UI root path derived from the file decides which images folder backs an
                    // empty image source.
                    DocRootPath = App.GetUIRootPath(DocPath);

                    App.Images.LoadImagesFolder(DocRootPath);

                    BuildTreeView();
                }
                catch (Exception err)
                {
                    // After a failed load, the document is cleared and the path emptied, so a
                    // later FileSave asks for a new path. The code below still records the
                    // baseline from whatever tree is showing.
                    Doc = null;
                    DocPath = "";
                    MessageBox.Show("Error trying to load button document:\n\n" + buttonfile_path + "\n\n" + err.Message);
                }

                // The baseline is built from the tree rather than read from the file. That way the
                // same XML builder that IsModified uses produces it, and IsModified returns false
                // right after a load.
                xmldoc = new XmlDocument();
                BuildTreeViewXmlDocument(xmldoc);
                SavedTreeViewXml = xmldoc.OuterXml;

                App.Editor.ToolbarPanel.UpdateCurrentTab();
            }

            internal void BuildTreeView()
            {
                string              save_root;
                string              node_name;
                ButtonItemTreeNode      node1;

                if (Doc == null) { return; }

                try
                {
                    node_name                       = Path.GetFileNameWithoutExtension(DocPath);

                    treeView1.Nodes.Clear();

                    node1                            = new ButtonItemTreeNode();
                    node1.Text                       = node_name;
                    node1.miType                     = "Button";
                    node1.ImageIndex                 = 0;
                    node1.SelectedImageIndex         = 0;

                    node1.miImageSource              = XmlHelper.GetAttributeValue(Doc, "/Button",                        "image_source");
                    node1.miImageName                = XmlHelper.GetAttributeValue(Doc, "/Button",                        "image");
                    node1.miShortcut                 = XmlHelper.GetAttributeValue(Doc, "/Button",                        "shortcut");
                    node1.miTooltip                  = XmlHelper.GetAttributeValue(Doc, "/Button",                        "tooltip");

                    node1.miAcadCommand              = XmlHelper.GetAttributeValue(Doc, "/Button/Commands/AcadCommand",   "command");
                    node1.miUstnCommand              = XmlHelper.GetAttributeValue(Doc, "/Button/Commands/UstnCommand",   "command");
                    node1.miUstnToolsettings         = XmlHelper.GetAttributeValue(Doc, "/Button/Commands/UstnCommand",   "toolsettings");

                    // The hover text is the tooltip plus the trimmed shortcut in brackets. For
                    // example, tooltip "Zoom in" with shortcut " zi " becomes "Zoom in [zi]". With
                    // an empty shortcut, the tooltip alone is used.
                    save_root                       = node1.miTooltip;
                              
                    if (node1.miShortcut.Trim() != "") { save_root = save_root + " [" + node1.miShortcut.Trim() + "]"; }
                    node1.ToolTipText               = save_root;

                    treeView1.Nodes.Add(node1);
                    treeView1.Focus();
                    // Setting SelectedNode raises AfterSelect, which fills the field panel from
                    // this node.
                    treeView1.SelectedNode = node1;
                }
                catch (Exception err)
                {
                    MessageBox.Show(err.Message + "\n\n" + err.StackTrace);
                }
            }

        #endregion


        #region Save Button File ...

            internal void SaveButtonFile(string buttonfile_path)
            {
                XmlDocument         xmldoc;

                try
                {
                    // An empty tree writes nothing. The tab is still updated below.
                    if (treeView1.Nodes.Count <= 0) 
                    {
                        MessageBox.Show("No data to save.  Button is empty."); 
                        return;
                    }

                    xmldoc = new XmlDocument();
                    BuildTreeViewXmlDocument(xmldoc);
                    xmldoc.Save(buttonfile_path);
                    // The baseline is set once the file is written. LoadButtonFile then reloads
                    // the saved file and records the baseline again from the reloaded tree.
                    SavedTreeViewXml = xmldoc.OuterXml;
                    LoadButtonFile(buttonfile_path);

                    // This runs only after the write and reload both succeed.
                    App.Editor.ToolbarPanel.AddToRecentlyOpened(buttonfile_path);
                }
                catch (Exception err)
                {
                    MessageBox.Show("Unable to save.\n\n" + err.Message);
                }

                // This runs on success and on failure alike, so the tab always reflects the
                // current state.
                App.Editor.ToolbarPanel.UpdateCurrentTab();
            }

            internal void BuildTreeViewXmlDocument(XmlDocument xmldoc)
            {
                ButtonItemTreeNode      rootNode;
                string              xml;

                // Every save starts from the embedded template, so elements and attributes this
                // method does not set keep their template values.
                xml = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.ButtonDocument.xml");
                xmldoc.LoadXml(xml);

                // With an empty tree, the caller gets the template alone, without signing.
                if (treeView1.Nodes.Count <= 0) { return; }

                rootNode = (ButtonItemTreeNode)treeView1.Nodes[0];

                // These paths and attribute names mirror the reads in BuildTreeView. A field added
                // on one side must be added on the other, or it will not survive a save and
                // reload. The node's display text is not stored; it comes back from the file name.
                XmlHelper.SetAttributeValue(xmldoc, "/Button", "image_source", rootNode.miImageSource);
                XmlHelper.SetAttributeValue(xmldoc, "/Button", "image", rootNode.miImageName);
                XmlHelper.SetAttributeValue(xmldoc, "/Button", "shortcut", rootNode.miShortcut);
                XmlHelper.SetAttributeValue(xmldoc, "/Button", "tooltip", rootNode.miTooltip);

                XmlHelper.SetAttributeValue(xmldoc, "/Button/Commands/AcadCommand", "command", rootNode.miAcadCommand);

                XmlHelper.SetAttributeValue(xmldoc, "/Button/Commands/UstnCommand", "command", rootNode.miUstnCommand);
                XmlHelper.SetAttributeValue(xmldoc, "/Button/Commands/UstnCommand", "toolsettings", rootNode.miUstnToolsettings);

                // Signing is the last step, after every attribute has been set.
                App.Licensing.SignAndLockXmlDocument(xmldoc, "/Button");
            }

        #endregion


        #region Synchronize Menu TreeView ...

            internal override void SynchTreeView()
            {
                int         tabPageIndex;

                // Synchronize the treeview w/the user panel

                if (UserPanelTreeNode == null) { return; }
                // This return also stops the sync while SynchUserPanel is filling the controls, so
                // values loaded into the panel are not written straight back.
                if (SUSPEND_EVENT_HANDLING) { return; }
                SUSPEND_EVENT_HANDLING = true;

                tabPageIndex = tabControl1.SelectedIndex;

                // Index 1 is tabPage2, which holds the button fields. On any other tab the node is
                // left unchanged.
                if (tabPageIndex == 1)
                {
                    SynchTreeView_Button();
                }

                SUSPEND_EVENT_HANDLING = false;

                // This runs on every accepted edit, so the tab header can show the modified state
                // reported by IsModified.
                App.Editor.ToolbarPanel.UpdateCurrentTab();
            }

            private void SynchTreeView_Button()
            {
                string              save_root;

                save_root = txtTooltip.Text;
                if (txtShortcut.Text.Trim() != "") { save_root = save_root + " [" + txtShortcut.Text.Trim() + "]"; }
                // The same tooltip-plus-shortcut rule as BuildTreeView, so the hover text matches
                // what a reload would produce.
                UserPanelTreeNode.ToolTipText = save_root;

                UserPanelTreeNode.miType          = "Button";
                UserPanelTreeNode.miShortcut      = txtShortcut.Text;
                UserPanelTreeNode.miTooltip       = txtTooltip.Text;
                UserPanelTreeNode.miUstnCommand   = txtUstnCommand.Text;
                // Stored as "True" or "False", the exact strings SynchUserPanel_Button checks when
                // reading it back.
                UserPanelTreeNode.miUstnToolsettings = chkUstnToolsettings.Checked.ToString();
                UserPanelTreeNode.miAcadCommand   = txtAcadCommand.Text;
                UserPanelTreeNode.miImageSource   = ucImageFields.GetImageSource();
                UserPanelTreeNode.miImageName     = ucImageFields.GetImageName();

                // Redraws the tree so DrawNode picks up a changed image source or name.
                treeView1.Refresh();
            }

        #endregion


        #region Synchronize Submenu User Panel ...

            private void SynchUserPanel()
            {
                ButtonItemTreeNode   parentNode;
                string          menuItemType;

                parentNode = treeView1.SelectedNode as ButtonItemTreeNode;
                if (parentNode == null) { return; }

                // The node is taken only after the guard passes. A nested call therefore leaves
                // UserPanelTreeNode on the node already being shown.
                if (SUSPEND_EVENT_HANDLING) { return; }
                SUSPEND_EVENT_HANDLING = true;

                UserPanelTreeNode = parentNode;
                menuItemType = UserPanelTreeNode.miType;

                // Only "Button" nodes fill the panel. For other types, the node is recorded but
                // the fields keep their previous values.
                if (menuItemType == "Button")   { SynchUserPanel_Button(); }

                treeView1.Focus();
                SUSPEND_EVENT_HANDLING = false;
            }

            private void SynchUserPanel_Button()
            {
                // Switching to the button tab first means the edits raised below pass the tab
                // check in SynchTreeView, once the flag is cleared.
                tabControl1.SelectedIndex =  1;

                txtDisplay.Text           =  UserPanelTreeNode.Text;
                txtShortcut.Text          =  UserPanelTreeNode.miShortcut;
                txtTooltip.Text           =  UserPanelTreeNode.miTooltip;
                txtUstnCommand.Text       =  UserPanelTreeNode.miUstnCommand;
                txtAcadCommand.Text       =  UserPanelTreeNode.miAcadCommand;

                chkUstnToolsettings.Checked = false;
                // Only the exact string "True" checks the box. Empty, missing or differently cased
                // values leave it unchecked.
                if (UserPanelTreeNode.miUstnToolsettings == "True") { chkUstnToolsettings.Checked = true; }

                ucImageFields.SetImageFields(UserPanelTreeNode.miImageSource, UserPanelTreeNode.miImageName);
                // When SetImageFields converts the image reference, the converted values are
                // copied into the node here. SynchTreeView is suppressed during this fill, so
                // nothing else would copy them. The node then differs from the saved baseline, and
                // IsModified reports a change.
                if (ucImageFields.IMAGE_SOURCE_CONVERSION)
                {
                    UserPanelTreeNode.miImageSource = ucImageFields.GetImageSource();
                    UserPanelTreeNode.miImageName   = ucImageFields.GetImageName();
                }
            }

        #endregion
    }
}
