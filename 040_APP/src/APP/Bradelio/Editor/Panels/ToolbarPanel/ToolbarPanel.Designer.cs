using BRIVABEX.Helpers;
using DevComponents.DotNetBar;
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace APP.Bradelio.Editor.Panels.ToolbarPanel
{
    internal class ToolbarPanel : UserControl
    {
        internal Application App;
        internal bool SuspendUpdateCurrentTab;
        private IContainer components;
        private TabStrip DocumentTabs;
        private Panel panMain;
        private OpenFileDialog openFileDialog1;
        private SaveFileDialog saveFileDialog1;

        private XmlDocument LoadObsoleteMenuFile(string menufile_path)
        {
            string xml = AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Bradelio.Editor.Resources.MenuDocument.xml");
            XmlDocument document = new XmlDocument();
            document.LoadXml(xml);
            FileInfo info = new FileInfo(menufile_path);
            string attributeValue = info.Directory.Name;
            XmlHelper.SetAttributeValue(document, "/Menu", "display", attributeValue);
            XmlNode node = document.SelectSingleNode("/Menu");
            this.AppendObsoleteMenuFile(node, menufile_path);
            return document;
        }

        private void AppendObsoleteMenuFile(XmlNode menu_node, string menufile_path)
        {
            if (menu_node != null && File.Exists(menufile_path))
            {
                XmlNode parentNode = menu_node.SelectSingleNode("./MenuItems");
                if (parentNode == null)
                {
                    parentNode = XmlHelper.CreateChildNode(menu_node, "MenuItems");
                    if (parentNode == null)
                    {
                        return;
                    }
                }
                using (StreamReader reader = File.OpenText(menufile_path))
                {
                    if (reader != null)
                    {
                        while (true)
                        {
                            string line = reader.ReadLine();
                            if (line == null)
                            {
                                return;
                            }
                            line = line.TrimStart(new char[0]);
                            if (line.StartsWith("-"))
                            {
                                XmlHelper.CreateChildNode(parentNode, "Separator");
                            }
                            else if (line.StartsWith("|"))
                            {
                                string[] fields = line.Split(new char[] { '|' });
                                if (fields.Length > 1)
                                {
                                    string title = fields[1].Trim();
                                    string acadCommand = "";
                                    string acadImageCommand = "";
                                    string ustnCommand = "";
                                    string ustnImageCommand = "";
                                    string toolsettings = "True";
                                    if (fields.Length > 2)
                                    {
                                        string command = fields[2];
                                        int ustnIndex = command.IndexOf("@USTN=");
                                        int acadIndex = command.IndexOf("@ACAD=");
                                        if ((ustnIndex >= 0) && (acadIndex >= 0))
                                        {
                                            if (ustnIndex < acadIndex)
                                            {
                                                ustnCommand = command.Substring(ustnIndex + 6, acadIndex - (ustnIndex + 6));
                                                acadCommand = command.Substring(acadIndex + 6);
                                            }
                                            else
                                            {
                                                ustnCommand = command.Substring(ustnIndex + 6);
                                                acadCommand = command.Substring(acadIndex + 6, ustnIndex - (acadIndex + 6));
                                            }
                                        }
                                        else if (ustnIndex >= 0)
                                        {
                                            ustnCommand = command.Substring(ustnIndex + 6);
                                        }
                                        else if (acadIndex >= 0)
                                        {
                                            acadCommand = command.Substring(acadIndex + 6);
                                        }
                                        else
                                        {
                                            ustnCommand = command;
                                        }
                                        ustnCommand = ustnCommand.Trim();
                                        acadCommand = acadCommand.Trim();
                                    }
                                    if (fields.Length > 3)
                                    {
                                        string imageCommand = fields[3];
                                        int ustnIndex = imageCommand.IndexOf("@USTN=");
                                        int acadIndex = imageCommand.IndexOf("@ACAD=");
                                        if ((ustnIndex >= 0) && (acadIndex >= 0))
                                        {
                                            if (ustnIndex < acadIndex)
                                            {
                                                ustnImageCommand = imageCommand.Substring(ustnIndex + 6, acadIndex - (ustnIndex + 6));
                                                acadImageCommand = imageCommand.Substring(acadIndex + 6);
                                            }
                                            else
                                            {
                                                ustnImageCommand = imageCommand.Substring(ustnIndex + 6);
                                                acadImageCommand = imageCommand.Substring(acadIndex + 6, ustnIndex - (acadIndex + 6));
                                            }
                                        }
                                        else if (ustnIndex >= 0)
                                        {
                                            ustnImageCommand = imageCommand.Substring(ustnIndex + 6);
                                        }
                                        else if (acadIndex >= 0)
                                        {
                                            acadImageCommand = imageCommand.Substring(acadIndex + 6);
                                        }
                                        else
                                        {
                                            ustnImageCommand = imageCommand;
                                        }
                                        ustnImageCommand = ustnImageCommand.Trim();
                                        acadImageCommand = acadImageCommand.Trim();
                                    }
                                    XmlNode node = XmlHelper.CreateChildNode(parentNode, "MenuItem");
                                    XmlHelper.AppendAttribute(node, "display", title);
                                    XmlHelper.AppendAttribute(node, "image", "");
                                    XmlHelper.AppendAttribute(node, "shortcut", "");
                                    XmlNode node2 = XmlHelper.CreateChildNode(node, "Commands");
                                    if ((acadCommand.Length > 0) || (acadImageCommand.Length > 0))
                                    {
                                        XmlNode node3 = XmlHelper.CreateChildNode(node2, "AcadCommand");
                                        XmlHelper.AppendAttribute(node3, "command", acadCommand);
                                        XmlHelper.AppendAttribute(node3, "image_command", acadImageCommand);
                                    }
                                    if ((ustnCommand.Length <= 0) && (ustnImageCommand.Length <= 0))
                                    {
                                        continue;
                                    }
                                    XmlNode node4 = XmlHelper.CreateChildNode(node2, "UstnCommand");
                                    XmlHelper.AppendAttribute(node4, "command", ustnCommand);
                                    XmlHelper.AppendAttribute(node4, "image_command", ustnImageCommand);
                                    XmlHelper.AppendAttribute(node4, "toolsettings", toolsettings);
                                }
                            }
                            else if (line.StartsWith(">"))
                            {
                                line = line.Substring(1).Trim();
                                if (line.Length <= 1)
                                {
                                    continue;
                                }
                                string[] subFields = line.Split(new char[] { '|' });
                                if (subFields.Length == 0)
                                {
                                    continue;
                                }
                                string subMenuName = subFields[0].Trim();
                                string acadImageCommand = "";
                                string ustnImageCommand = "";
                                if (subFields.Length > 1)
                                {
                                    string imageCommand = subFields[1];
                                    int ustnIndex = imageCommand.IndexOf("@USTN=");
                                    int acadIndex = imageCommand.IndexOf("@ACAD=");
                                    if ((ustnIndex >= 0) && (acadIndex >= 0))
                                    {
                                        if (ustnIndex < acadIndex)
                                        {
                                            ustnImageCommand = imageCommand.Substring(ustnIndex + 6, acadIndex - (ustnIndex + 6));
                                            acadImageCommand = imageCommand.Substring(acadIndex + 6);
                                        }
                                        else
                                        {
                                            ustnImageCommand = imageCommand.Substring(ustnIndex + 6);
                                            acadImageCommand = imageCommand.Substring(acadIndex + 6, ustnIndex - (acadIndex + 6));
                                        }
                                    }
                                    else if (ustnIndex >= 0)
                                    {
                                        ustnImageCommand = imageCommand.Substring(ustnIndex + 6);
                                    }
                                    else if (acadIndex >= 0)
                                    {
                                        acadImageCommand = imageCommand.Substring(acadIndex + 6);
                                    }
                                    else
                                    {
                                        ustnImageCommand = imageCommand;
                                    }
                                    ustnImageCommand = ustnImageCommand.Trim();
                                    acadImageCommand = acadImageCommand.Trim();
                                }
                                XmlNode node7 = XmlHelper.CreateChildNode(parentNode, "SubMenu");
                                XmlHelper.AppendAttribute(node7, "display", subMenuName);
                                XmlHelper.AppendAttribute(node7, "image", "");
                                XmlHelper.AppendAttribute(node7, "shortcut", "");
                                XmlNode node8 = XmlHelper.CreateChildNode(node7, "Commands");
                                if (acadImageCommand.Length > 0)
                                {
                                    XmlNode node9 = XmlHelper.CreateChildNode(node8, "AcadCommand");
                                    XmlHelper.AppendAttribute(node9, "command", "");
                                    XmlHelper.AppendAttribute(node9, "image_command", acadImageCommand);
                                }
                                if (ustnImageCommand.Length > 0)
                                {
                                    XmlNode node10 = XmlHelper.CreateChildNode(node8, "UstnCommand");
                                    XmlHelper.AppendAttribute(node10, "command", "");
                                    XmlHelper.AppendAttribute(node10, "image_command", ustnImageCommand);
                                    XmlHelper.AppendAttribute(node10, "toolsettings", "False");
                                }
                                FileInfo info = new FileInfo(menufile_path);
                                string subMenuPath = info.DirectoryName + "/" + subMenuName + "/SiteMenu.mnu";
                                subMenuPath = subMenuPath.Replace(@"\", "/");
                                this.AppendObsoleteMenuFile(node7, subMenuPath);
                            }
                        }
                    }
                }
            }
        }

        internal ToolbarPanel(Application app)
        {
            this.App = app;
            this.InitializeComponent();
        }

        internal void LoadToolbar(string toolbar_items)
        {
            this.panMain.Controls.Clear();
            this.DocumentTabs.Tabs.Clear();
        }

        internal void OpenDocument()
        {
            try
            {
                string docPath = "";
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
                if (currentPanel != null)
                {
                    docPath = currentPanel.DocPath;
                }
                string initialDirectory = "";
                string fileName = "";
                if (docPath == "")
                {
                    initialDirectory = this.App.RootFolderPath;
                    fileName = "";
                }
                else
                {
                    initialDirectory = docPath.Trim();
                    fileName = Path.GetFileName(docPath);
                }
                initialDirectory = initialDirectory.Replace(@"/", @"\");
                this.openFileDialog1.Title = "Select Menu or Button XML File";
                this.openFileDialog1.InitialDirectory = initialDirectory;
                this.openFileDialog1.FileName = fileName;
                this.openFileDialog1.Filter = "XML Files (*.xml)|*.xml|All Files (*.*)|*.*";
                this.openFileDialog1.FilterIndex = 0;
                this.openFileDialog1.CheckFileExists = true;
                this.openFileDialog1.CheckPathExists = true;
                this.openFileDialog1.Multiselect = false;
                this.openFileDialog1.ValidateNames = true;
                this.openFileDialog1.ShowHelp = false;
                this.openFileDialog1.ShowReadOnly = false;
                if (this.openFileDialog1.ShowDialog() != DialogResult.Cancel)
                {
                    this.OpenDocument(this.openFileDialog1.FileName);
                }
            }
            catch (Exception exception)
            {
                MessageBox.Show(exception.Message);
            }
        }

        internal void OpenDocument(string filepath)
        {
            try
            {
                if (filepath == "")
                {
                    return;
                }
                if (!File.Exists(filepath))
                {
                    MessageBox.Show("File doesn't exist: " + filepath);
                    return;
                }
                XmlDocument document = null;
                if (filepath.ToUpper().EndsWith(".MNU"))
                {
                    document = this.LoadObsoleteMenuFile(filepath);
                    string menuFileName = XmlHelper.GetAttributeValue(document, "/Menu", "display") + ".xml";
                    filepath = Directory.GetParent(filepath).Parent.FullName + @"\" + menuFileName;
                    document.Save(filepath);
                }
                if (document == null)
                {
                    document = new XmlDocument();
                    document.Load(filepath);
                }
                if (document.SelectSingleNode("/Button") != null)
                {
                    this.NewButtonDocument(filepath);
                    this.UpdateCurrentTab();
                    this.AddToRecentlyOpened(filepath);
                    return;
                }
                if (document.SelectSingleNode("/Menu") != null)
                {
                    this.NewMenuDocument(filepath);
                    this.UpdateCurrentTab();
                    this.AddToRecentlyOpened(filepath);
                    return;
                }
            }
            catch (Exception exception)
            {
                MessageBox.Show("Error trying to load menu document:\n\n" + filepath + "\n\n" + exception.Message);
            }
            MessageBox.Show("Not a Menu or Button file: \n\n" + filepath, "Bradelio UI");
        }

        internal void AddToRecentlyOpened(string filepath)
        {
            ArrayList toolbarEditorRecentFiles = this.App.Editor.UserSettings.ToolbarEditorRecentFiles;
            for (int position = 1; position <= toolbarEditorRecentFiles.Count; position++)
            {
                if (((string)toolbarEditorRecentFiles[position - 1]) == filepath)
                {
                    toolbarEditorRecentFiles.RemoveAt(position - 1);
                }
            }
            toolbarEditorRecentFiles.Add(filepath);
            if (toolbarEditorRecentFiles.Count > 10)
            {
                toolbarEditorRecentFiles.RemoveAt(0);
            }
        }

        internal void NewMenuDocument(string filepath)
        {
            if (!this.SelectTab(filepath))
            {
                string tab_name = "";
                if (filepath != "")
                {
                    tab_name = new FileInfo(filepath).Name.Trim();
                }
                if (tab_name == "")
                {
                    tab_name = "Untitled*";
                }
                this.HideAll();
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel = new APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel(this.App);
                TabItem item = this.AppendTab(tab_name, panel);
                panel.IsMenuEditor = true;
                this.panMain.Controls.Add(panel);
                panel.Dock = DockStyle.Fill;
                panel.TabItem = item;
                panel.LoadMenu(filepath);
                this.UpdateCurrentTab();
            }
        }

        internal void NewButtonDocument(string filepath)
        {
            if (!this.SelectTab(filepath))
            {
                string tab_name = "";
                if (filepath != "")
                {
                    tab_name = new FileInfo(filepath).Name.Trim();
                }
                if (tab_name == "")
                {
                    tab_name = "Untitled*";
                }
                this.HideAll();
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel.ButtonEditorPanel panel = new APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.ButtonEditorPanel.ButtonEditorPanel(this.App);
                TabItem item = this.AppendTab(tab_name, panel);
                panel.IsButtonEditor = true;
                this.panMain.Controls.Add(panel);
                panel.Dock = DockStyle.Fill;
                panel.TabItem = item;
                panel.LoadButton(filepath);
            }
        }

        internal void SynchTreeView()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel != null)
            {
                currentPanel.SynchTreeView();
            }
        }

        private bool SelectTab(string filepath)
        {
            try
            {
                string key = filepath.Trim().ToUpper();
                if (key == "")
                {
                    return false;
                }
                foreach (TabItem tab in this.DocumentTabs.Tabs)
                {
                    APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel tag = tab.Tag as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel;
                    if ((tag != null) && (tag.DocPath.ToUpper() == key))
                    {
                        this.DocumentTabs.SelectedTab = tab;
                        return true;
                    }
                }
            }
            catch
            {
            }
            return false;
        }

        private void HideAll()
        {
            foreach (TabItem item in this.DocumentTabs.Tabs)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel tag = item.Tag as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel;
                if (tag != null)
                {
                    tag.Hide();
                }
            }
        }

        private TabItem AppendTab(string tab_name, APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel panel)
        {
            TabItem item = new TabItem {
                Text = tab_name,
                Tag = panel
            };
            this.DocumentTabs.Tabs.Add(item);
            this.DocumentTabs.RecalcSize();
            this.DocumentTabs.Refresh();
            this.DocumentTabs.SelectedTab = item;
            return item;
        }

        internal void SaveAllDocuments()
        {
            foreach (TabItem item in this.DocumentTabs.Tabs)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel tag = item.Tag as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel;
                if (tag != null)
                {
                    this.DocumentTabs.SelectedTab = item;
                    tag.FileSave();
                }
            }
        }

        internal void SaveCurrentDocument()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel != null)
            {
                currentPanel.FileSave();
            }
        }

        internal bool AnyUnsavedChanges()
        {
            foreach (TabItem item in this.DocumentTabs.Tabs)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel tag = item.Tag as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel;
                if ((tag != null) && tag.IsModified())
                {
                    return true;
                }
            }
            return false;
        }

        internal void UpdateCurrentTab()
        {
            if (!this.SuspendUpdateCurrentTab)
            {
                string text = "";
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
                if (currentPanel != null)
                {
                    Image image = currentPanel.GetImage();
                    if (image != null)
                    {
                        this.DocumentTabs.SelectedTab.Image = image;
                    }
                    else
                    {
                        this.DocumentTabs.SelectedTab.Image = null;
                        text = "";
                        if (currentPanel.DocPath.Trim() == "")
                        {
                            text = "Untitled";
                        }
                        else
                        {
                            text = new FileInfo(currentPanel.DocPath).Name;
                        }
                    }
                    if (currentPanel.IsModified())
                    {
                        text = text + "*";
                    }
                    this.DocumentTabs.SelectedTab.Text = text;
                    string documentPath = currentPanel.DocPath.Trim();
                    if (documentPath == "")
                    {
                        documentPath = "Untitled";
                    }
                    if (currentPanel.IsMenuEditor)
                    {
                        this.App.Editor.Text = "Menu Editor - " + documentPath;
                        this.App.Editor.SetMainMenu("MenuEditor");
                        return;
                    }
                    if (currentPanel.IsButtonEditor)
                    {
                        this.App.Editor.Text = "Button Editor - " + documentPath;
                        this.App.Editor.SetMainMenu("ButtonEditor");
                        return;
                    }
                }
                this.App.Editor.LoadPanel("ToolbarPanel");
                this.App.Editor.Text = "Toolbar Editor";
                this.App.Editor.SetMainMenu("ToolbarEditor");
            }
        }

        internal void SaveAsCurrentDocument()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel != null)
            {
                currentPanel.FileSaveAs();
            }
        }

        internal void CloseCurrentDocument()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel != null)
            {
                if (currentPanel.IsModified())
                {
                    string text;
                    if (currentPanel.DocPath == "")
                    {
                        text = "Save changes to Untitled?";
                    }
                    else
                    {
                        text = "Save changes to file: \n\n" + currentPanel.DocPath;
                    }
                    DialogResult result = MessageBox.Show(text, "Save Changes?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                    if (result == DialogResult.Cancel)
                    {
                        throw new Exception("Process cancelled by user");
                    }
                    if (result == DialogResult.Yes)
                    {
                        currentPanel.FileSave();
                    }
                }
                this.DocumentTabs.SelectedTab.Tag = null;
                this.DocumentTabs.Tabs.Remove(this.DocumentTabs.SelectedTab);
                if (this.DocumentTabs.Tabs.Count == 0)
                {
                    this.UpdateCurrentTab();
                }
                currentPanel.Hide();
                currentPanel.Dispose();
                currentPanel = null;
            }
        }

        internal void CloseAllDocuments()
        {
            if (this.DocumentTabs.Tabs.Count > 0)
            {
                int count = this.DocumentTabs.Tabs.Count;
                int closedCount = 0;
                while (closedCount < count)
                {
                    this.DocumentTabs.SelectedTabIndex = 0;
                    this.CloseCurrentDocument();
                    closedCount++;
                }
            }
        }

        internal void ExitApplication()
        {
        }

        private void DocumentTabs_SelectedTabChanging(object sender, TabStripTabChangingEventArgs e)
        {
            this.HideAll();
        }

        private void DocumentTabs_SelectedTabChanged(object sender, TabStripTabChangedEventArgs e)
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel != null)
            {
                this.SuspendUpdateCurrentTab = true;
                currentPanel.Visible = true;
                this.SuspendUpdateCurrentTab = false;
                this.UpdateCurrentTab();
            }
        }

        private APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel GetCurrentPanel()
        {
            if (this.DocumentTabs.SelectedTab == null)
            {
                return null;
            }
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel tag = this.DocumentTabs.SelectedTab.Tag as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel;
            if (tag == null)
            {
                return null;
            }
            return tag;
        }

        private void DocumentTabs_TabItemClose(object sender, TabStripActionEventArgs e)
        {
            try
            {
                this.CloseCurrentDocument();
            }
            catch (Exception)
            {
                e.Cancel = true;
            }
        }

        internal void CreateNewMenuItem(string location)
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.CreateNewMenuItem(location);
                }
            }
        }

        internal void CopyMenuItem()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.Copy();
                }
            }
        }

        internal void PasteMenuItem(string location)
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.Paste(location);
                }
            }
        }

        internal void CreateNewSubMenu(string location)
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.CreateNewSubMenu(location);
                }
            }
        }

        internal void CreateNewSeparator(string location)
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.CreateNewSeparator(location);
                }
            }
        }

        internal void DeleteSelectedTreeNode()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.DeleteSelectedTreeNode();
                }
            }
        }

        internal void ShowExampleMenu()
        {
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    panel2.ShowExampleMenu();
                }
            }
        }

        internal void ReceivedEditMenuPopup()
        {
            XmlDocument document;
            APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels._EditorPanel currentPanel = this.GetCurrentPanel();
            if (currentPanel.IsMenuEditor)
            {
                APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel panel2 = currentPanel as APP.Bradelio.Editor.Panels.ToolbarPanel.EditorPanels.MenuEditorPanel.MenuEditorPanel;
                if (panel2 != null)
                {
                    this.App.Editor.MM3_ShowExampleMenu.Enabled = true;
                    if (panel2.IsTreeViewNodeSelected())
                    {
                        if (panel2.IsSelectedTreeNodeAParent())
                        {
                            this.App.Editor.MM3_AppendNewSubMenuChild.Enabled = true;
                            this.App.Editor.MM3_PrependNewSubMenuChild.Enabled = true;
                            this.App.Editor.MM3_AppendNewCommandChild.Enabled = true;
                            this.App.Editor.MM3_PrependNewCommandChild.Enabled = true;
                            this.App.Editor.MM3_AppendNewSeparatorChild.Enabled = true;
                            this.App.Editor.MM3_PrependNewSeparatorChild.Enabled = true;
                        }
                        if (!panel2.IsTreeViewRootNodeSelected())
                        {
                            this.App.Editor.MM3_InsertNewSubMenuBefore.Enabled = true;
                            this.App.Editor.MM3_InsertNewSubMenuAfter.Enabled = true;
                            this.App.Editor.MM3_InsertNewCommandBefore.Enabled = true;
                            this.App.Editor.MM3_InsertNewCommandAfter.Enabled = true;
                            this.App.Editor.MM3_InsertNewSeparatorBefore.Enabled = true;
                            this.App.Editor.MM3_InsertNewSeparatorAfter.Enabled = true;
                            this.App.Editor.MM3_EditCut.Enabled = true;
                            this.App.Editor.MM3_EditCopy.Enabled = true;
                            this.App.Editor.MM3_EditDelete.Enabled = true;
                            try
                            {
                                document = new XmlDocument();
                                document.LoadXml(Clipboard.GetText());
                                if (document.SelectSingleNode("/Bradelio_Clipboard") != null)
                                {
                                    this.App.Editor.MM3_EditPasteBefore.Enabled = true;
                                    this.App.Editor.MM3_EditPasteAfter.Enabled = true;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.DocumentTabs = new TabStrip();
            this.panMain = new Panel();
            this.openFileDialog1 = new OpenFileDialog();
            this.saveFileDialog1 = new SaveFileDialog();
            base.SuspendLayout();
            this.DocumentTabs.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.DocumentTabs.AutoSelectAttachedControl = true;
            this.DocumentTabs.CanReorderTabs = false;
            this.DocumentTabs.CloseButtonOnTabsAlwaysDisplayed = false;
            this.DocumentTabs.CloseButtonVisible = true;
            this.DocumentTabs.Cursor = Cursors.Default;
            this.DocumentTabs.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.DocumentTabs.Location = new Point(0, 0);
            this.DocumentTabs.Name = "DocumentTabs";
            this.DocumentTabs.SelectedTab = null;
            this.DocumentTabs.SelectedTabFont = new Font("Tahoma", 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.DocumentTabs.Size = new Size(0x362, 30);
            this.DocumentTabs.Style = eTabStripStyle.VS2005;
            this.DocumentTabs.TabAlignment = eTabStripAlignment.Top;
            this.DocumentTabs.TabIndex = 0;
            this.DocumentTabs.TabLayoutType = eTabLayoutType.FixedWithNavigationBox;
            this.DocumentTabs.SelectedTabChanging += new TabStrip.SelectedTabChangingEventHandler(this.DocumentTabs_SelectedTabChanging);
            this.DocumentTabs.TabItemClose += new TabStrip.UserActionEventHandler(this.DocumentTabs_TabItemClose);
            this.DocumentTabs.SelectedTabChanged += new TabStrip.SelectedTabChangedEventHandler(this.DocumentTabs_SelectedTabChanged);
            this.panMain.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.panMain.BackColor = Color.LightSteelBlue;
            this.panMain.Location = new Point(0, 0x1e);
            this.panMain.Name = "panMain";
            this.panMain.Size = new Size(0x362, 0x1f3);
            this.panMain.TabIndex = 2;
            this.openFileDialog1.FileName = "openFileDialog1";
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.Controls.Add(this.panMain);
            base.Controls.Add(this.DocumentTabs);
            base.Name = "ToolbarPanel";
            base.Size = new Size(0x362, 0x209);
            base.ResumeLayout(false);
        }
    }
}
