/*
 * A panel that edits one XML list document at a time in a name box and a grid. Load turns the
 * document into grid columns (the document's own, then four fixed item attributes) and rows, and
 * BuildDocument turns the grid back into XML. IsModified compares that output with SavedXml, which
 * is taken after each load or save. Every switch of document goes through CloseCurrentDocument,
 * which offers to save before clearing state. Files are signed by the application's licensing
 * object before writing, and each opened or saved path moves to the end of a recent list capped at
 * ten.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace APP.Bradelio.Editor.Panels.TabListEditorPanel
{
    /// <summary>
    /// The editor's tab list panel (declared nowhere; written from EditorForm's File menu calls and the tab list files
    /// TabListForm reads): a list document (/List with its display name, Columns/Column name, display, width, and
    /// ListItems/ListItem with one attribute a column plus command, bold, back_color, fore_color) shown as a grid of
    /// its items, its columns first. New, Open (a dialog or a recent path), Save (signed as the menu and button editors
    /// sign theirs), Save As and Close of the current document; opened and saved paths go to the recent tab list files.
    /// </summary>
    internal class TabListEditorPanel : UserControl
    {
        /// <summary>
        /// Fixed per-item attributes shown as the grid's trailing columns; BuildDocument relies on
        /// them being the last ItemAttributes.Length columns.
        /// </summary>
        private static readonly string[] ItemAttributes = { "command", "bold", "back_color", "fore_color" };

        private APP.Application App;
        internal string DocPath = "";
        internal XmlDocument Doc;
        /// <summary>
        /// Unsigned OuterXml of the BuildDocument output at the last load or save, which is the
        /// baseline IsModified compares with; it is empty while no document is loaded.
        /// </summary>
        private string SavedXml = "";
        internal TextBox txtDisplay;
        internal DataGridView gridItems;
        private Label lblDisplay;
        private Label lblPath;

        internal TabListEditorPanel(APP.Application app)
        {
            App = app;
            lblDisplay = new Label();
            txtDisplay = new TextBox();
            lblPath = new Label();
            gridItems = new DataGridView();
            SuspendLayout();
            lblDisplay.Location = new Point(8, 11);
            lblDisplay.Size = new Size(80, 16);
            lblDisplay.Text = "List Name";
            txtDisplay.Location = new Point(90, 8);
            txtDisplay.Size = new Size(260, 20);
            txtDisplay.Name = "txtDisplay";
            lblPath.Location = new Point(360, 11);
            lblPath.Size = new Size(400, 16);
            lblPath.Name = "lblPath";
            gridItems.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridItems.Location = new Point(8, 36);
            gridItems.Size = new Size(520, 300);
            gridItems.Name = "gridItems";
            gridItems.AllowUserToAddRows = true;
            Controls.Add(lblDisplay);
            Controls.Add(txtDisplay);
            Controls.Add(lblPath);
            Controls.Add(gridItems);
            BackColor = Color.LightSteelBlue;
            Name = "TabListEditorPanel";
            Size = new Size(536, 344);
            ResumeLayout(false);
            // Doc is still null here, so the close step inside NewDocument asks nothing.
            NewDocument();
        }

        /// <summary>A new list: one Name column and no items, not yet saved.</summary>
        internal void NewDocument()
        {
            // Closing first gives the user the chance to save the current changes; whatever the
            // answer, the new list replaces the current one.
            CloseCurrentDocument();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<List display=\"New List\"><Columns><Column name=\"name\" display=\"Name\" width=\"200\" /></Columns><ListItems /></List>");
            // The empty path marks the list unsaved, so a later Save goes through Save As.
            Load(doc, "");
        }

        internal void OpenDocument()
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Tab list files (*.xml)|*.xml|All files (*.*)|*.*";
                dialog.Title = "Open Tab List";
                if (DocPath != "") dialog.InitialDirectory = Path.GetDirectoryName(DocPath);
                else if (App.RootFolderPath != "") dialog.InitialDirectory = App.RootFolderPath;
                if (dialog.ShowDialog(this) != DialogResult.OK) return;
                OpenDocument(dialog.FileName);
            }
        }

        internal void OpenDocument(string filepath)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs and entities that the file references are not
            // fetched while loading.
            doc.XmlResolver = null;
            try
            {
                doc.Load(filepath);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to open the tab list: " + filepath + "\n\n" + ex.Message, "Bradelio UI");
                return;
            }
            // Both checks run before the current document is closed, so an unreadable or wrong
            // file leaves the open document untouched.
            if (doc.SelectSingleNode("/List") == null)
            {
                MessageBox.Show("Not a tab list file: " + filepath, "Bradelio UI");
                return;
            }
            CloseCurrentDocument();
            Load(doc, filepath);
            AddToRecentlyOpened(filepath);
        }

        internal void SaveDocument()
        {
            if (DocPath == "") { SaveAsDocument(); return; }
            Save(DocPath);
        }

        internal void SaveAsDocument()
        {
            using (SaveFileDialog dialog = new SaveFileDialog())
            {
                dialog.Filter = "Tab list files (*.xml)|*.xml|All files (*.*)|*.*";
                dialog.Title = "Save Tab List As";
                if (DocPath != "") dialog.FileName = DocPath;
                if (dialog.ShowDialog(this) != DialogResult.OK) return;
                Save(dialog.FileName);
            }
        }

        /// <summary>Offers to save a changed document, then empties the panel.</summary>
        internal void CloseCurrentDocument()
        {
            if (Doc != null && IsModified())
            {
                // SaveDocument may show Save As; if that is cancelled or the save fails, the panel
                // is still cleared below.
                if (MessageBox.Show("Save changes to " + (DocPath == "" ? txtDisplay.Text : DocPath) + "?", "Bradelio UI",
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    SaveDocument();
            }
            Doc = null;
            DocPath = "";
            SavedXml = "";
            gridItems.Columns.Clear();
            txtDisplay.Text = "";
            lblPath.Text = "";
        }

        internal bool IsModified()
        {
            // The XML is rebuilt from the UI on every call. For example, resizing the Name column
            // from 200 to 250 changes its width attribute, so the result becomes true.
            return Doc != null && BuildDocument().OuterXml != SavedXml;
        }

        private void Load(XmlDocument doc, string filepath)
        {
            Doc = doc;
            DocPath = filepath;
            lblPath.Text = filepath;
            txtDisplay.Text = XmlHelper.GetAttributeValue(doc, "/List", "display");
            gridItems.Columns.Clear();
            gridItems.Rows.Clear();
            foreach (XmlNode column in doc.SelectNodes("/List/Columns/Column"))
            {
                int width;
                // A missing or non-numeric width falls back to 100, so width="abc" gives a
                // 100-pixel column.
                if (!int.TryParse(XmlHelper.GetAttributeValue(column, "width"), out width)) width = 100;
                // The name attribute becomes the column Name, which later serves as the item
                // attribute key; display becomes the header text.
                int index = gridItems.Columns.Add(XmlHelper.GetAttributeValue(column, "name"), XmlHelper.GetAttributeValue(column, "display"));
                gridItems.Columns[index].Width = width;
            }
            foreach (string attribute in ItemAttributes) gridItems.Columns.Add(attribute, attribute);
            foreach (XmlNode item in doc.SelectNodes("/List/ListItems/ListItem"))
            {
                object[] values = new object[gridItems.Columns.Count];
                // Each cell takes the item's attribute named after its column. With columns name
                // and command, <ListItem name="A" command="x" /> fills A and x, and other cells
                // get whatever GetAttributeValue returns for an absent attribute.
                for (int i = 0; i < values.Length; i++) values[i] = XmlHelper.GetAttributeValue(item, gridItems.Columns[i].Name);
                gridItems.Rows.Add(values);
            }
            // The baseline comes from the grid rather than the file, so a freshly loaded document
            // counts as unmodified even if the file held formatting or nodes the grid does not
            // keep.
            SavedXml = BuildDocument().OuterXml;
        }

        /// <summary>The document as the panel shows it: the list name, the columns as loaded and one item a row.</summary>
        internal XmlDocument BuildDocument()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<List><Columns /><ListItems /></List>");
            XmlHelper.AppendAttribute(doc.DocumentElement, "display", txtDisplay.Text);
            XmlNode columns = doc.SelectSingleNode("/List/Columns");
            XmlNode items = doc.SelectSingleNode("/List/ListItems");
            // The document's own columns lead: 3 document columns plus the 4 fixed ones give 7
            // grid columns and a column_count of 3.
            int column_count = gridItems.Columns.Count - ItemAttributes.Length;
            for (int i = 0; i < column_count; i++)
            {
                XmlNode column = XmlHelper.CreateChildNode(columns, "Column");
                XmlHelper.AppendAttribute(column, "name", gridItems.Columns[i].Name);
                XmlHelper.AppendAttribute(column, "display", gridItems.Columns[i].HeaderText);
                XmlHelper.AppendAttribute(column, "width", gridItems.Columns[i].Width.ToString());
            }
            foreach (DataGridViewRow row in gridItems.Rows)
            {
                // Skips the grid's blank row for adding items.
                if (row.IsNewRow) continue;
                XmlNode item = XmlHelper.CreateChildNode(items, "ListItem");
                for (int i = 0; i < gridItems.Columns.Count; i++)
                {
                    string value = Convert.ToString(row.Cells[i].Value);
                    // Document columns are always written, even when empty, while a fixed
                    // attribute is written only when non-empty. Convert.ToString turns a null cell
                    // value into "".
                    if (i < column_count || value != "") XmlHelper.AppendAttribute(item, gridItems.Columns[i].Name, value);
                }
            }
            return doc;
        }

        private void Save(string filepath)
        {
            // Commits any cell still being edited so that its text reaches BuildDocument.
            gridItems.EndEdit();
            XmlDocument doc = BuildDocument();
            // Captured before signing so that SavedXml matches later unsigned BuildDocument
            // output; taken after signing, it would make the document look modified at once.
            string unsigned = doc.OuterXml;
            try
            {
                App.Licensing.SignAndLockXmlDocument(doc, "/List");
                doc.Save(filepath);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to save the tab list: " + filepath + "\n\n" + ex.Message, "Bradelio UI");
                return;
            }
            // State changes only after a successful write; on failure, the previous path and
            // baseline stay.
            Doc = doc;
            DocPath = filepath;
            lblPath.Text = filepath;
            SavedXml = unsigned;
            AddToRecentlyOpened(filepath);
        }

        private void AddToRecentlyOpened(string filepath)
        {
            ArrayList recent = App.Editor.UserSettings.TabListEditorRecentFiles;
            recent.Remove(filepath);
            recent.Add(filepath);
            // Keeps the most recent path last, with no duplicates, and drops the oldest entry past
            // ten. Re-opening the oldest of ten paths moves it to the end, and the count stays
            // ten.
            if (recent.Count > 10) recent.RemoveAt(0);
        }
    }
}
