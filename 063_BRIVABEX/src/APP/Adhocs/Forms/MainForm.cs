/*
 * Edits the adhoc attributes (name, type, value) of elements chosen in a host application, talking
 * to that host only through string messages sent with App.SendMessage and App.PostMessage. A
 * selection arrives as XML of the form /Elements/Element/Adhocs/Adhoc and is kept in
 * SelectedElementsDoc. The adhocs are shown in a grid bound to App.AdhocsDataSet's "Adhocs" table.
 * Rows are added, edited through EditForm, or deleted there, and then written back to every
 * selected element in Append or Replace mode. Commands that need the user to pick an element post
 * a Start message and show a prompt; the host answers through the FinishCommand_* methods.
 * UpdateDisplay is re-run after each step to recompute button states and the status bar.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;

namespace APP.Adhocs.Forms
{
    /// <summary>
    /// Every grid read and write goes through App.AdhocsDataSet.Tables["Adhocs"], so that table
    /// must exist before the constructor runs SetupDataGrid.
    /// </summary>
    internal class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Shared application object: owner of the adhoc dataset, the dialogs and the message
        /// channel to the host; SendMessage returns the host's reply as a string.
        /// </summary>
        Application App;

        /// <summary>
        /// Set on the first Activated event, so the title and the initial selection fetch run once,
        /// not on every reactivation.
        /// </summary>
        private bool FormInitialized = false;

        /// <summary>
        /// Wraps dataTable with no filter or sort and only current rows, so rows deleted from the
        /// table drop out of the grid.
        /// </summary>
        private System.Data.DataView dataView;
        private System.Data.DataTable dataTable;

        /// <summary>
        /// A new editor is created for each Add New or Edit click and stored here.
        /// </summary>
        private EditForm AdhocEditForm;
        /// <summary>
        /// Parsed selection; null means nothing is selected, which keeps Set disabled. SaveChanges
        /// rewrites this same document in place.
        /// </summary>
        private XmlDocument SelectedElementsDoc;
        /// <summary>
        /// Status-bar text while a host command waits for the user; an empty string makes
        /// UpdateDisplay show the element count instead.
        /// </summary>
        private string Command_Prompt = "";

        /// <summary>
        /// Last selection XML that parsed and held at least one element; Cancel reloads it to
        /// discard grid edits. It is emptied before every load, so a failed load leaves nothing to
        /// revert to.
        /// </summary>
        private string SavedElementsXml = "";

        /// <summary>
        /// These three flags are read by AdhocReadOnlyStatus to refuse deletion; the code here only
        /// initialises them to false.
        /// </summary>
        private bool ReadOnly_File = false;
        private bool Reference_File = false;
        private bool Locked_Element = false;

        internal MainForm(Application app)
        {
            this.App = app;

            // Order matters: InitializeComponent creates dataGridView1, SetupDataGrid adds its
            // columns, and only after that does column 0, the ID column, exist.
            InitializeComponent();
            SetupDataGrid();
            this.dataGridView1.Columns[0].Visible = false;
        }

        #region Check Commands and Command States

        internal void SetCommandState(string command_name)
        {
        }

        /// <summary>
        /// Drops any pending prompt and refreshes, so the status line falls back to the
        /// selected-element count.
        /// </summary>
        internal void ClearCommandState()
        {
            this.Command_Prompt = "";
            UpdateDisplay();
        }

        /// <summary>
        /// Forgets the selection when a new design file is opened; the rows in AdhocsDataSet are
        /// not cleared here.
        /// </summary>
        internal void SystemNewDesignFile()
        {
            this.SelectedElementsDoc = null;
            this.Command_Prompt = "";
            this.UpdateDisplay();
        }

        /// <summary>
        /// Default path: loads the selection and reports a summary in a message box.
        /// </summary>
        private void SetSelectedElements(string elements_xml)
        {
            this.SetSelectedElements(elements_xml, true);
        }

        /// <summary>
        /// Replaces both the grid content and the selection. The table is cleared first; invalid
        /// XML or zero elements falls into the catch, which leaves SelectedElementsDoc null and the
        /// grid empty.
        /// </summary>
        private void SetSelectedElements(string elements_xml, bool show_prompts)
        {
            SavedElementsXml = "";

            try
            {
                App.AdhocsDataSet.Clear();

                this.SelectedElementsDoc = new XmlDocument();
                this.SelectedElementsDoc.LoadXml(elements_xml);

                XmlNodeList element_nodes = this.SelectedElementsDoc.SelectNodes("/Elements/Element");
                // An empty selection is routed to the same catch as unparsable XML, so both end
                // with no selection.
                if (element_nodes.Count == 0)
                    throw new Exception();

                // Stored only once parsing and the element check have passed, so Cancel never
                // reloads a selection that failed.
                SavedElementsXml = elements_xml;

                // Counts elements whose Adhocs node has at least one child; the count only shapes
                // the message wording.
                int adhocs_element_count = 0;
                foreach (XmlNode element_node in element_nodes)
                {
                    XmlNode Adhocs1 = element_node.SelectSingleNode("./Adhocs");
                    if (Adhocs1 != null && Adhocs1.ChildNodes.Count > 0)
                        adhocs_element_count++;
                }

                string message = "\n  You have selected ";

                if (element_nodes.Count == 1)
                {
                    // A single element always has its own adhocs loaded into the grid.
                    SetSelectedAdhocs(this.SelectedElementsDoc.OuterXml);

                    message += "(1) element with";
                    if (adhocs_element_count <= 0) message += "out";
                    message += " adhoc attributes.             \n";
                }
                else
                {
                    // With several elements the grid is filled only when every element carries the
                    // same adhocs; otherwise it stays empty after the Clear above, and a save
                    // writes only what the user then adds.
                    bool adhocs_match = IfElementAdhocsMatch(this.SelectedElementsDoc);
                    if (adhocs_match)
                        SetSelectedAdhocs(this.SelectedElementsDoc.OuterXml);

                    message += "(" + element_nodes.Count.ToString().Trim() + ") ";
                    message += "elements";
                    // Example: 5 elements of which 3 have adhocs gives "(5) elements.  (2) of
                    // those elements do not contain any adhoc attributes."
                    if (adhocs_element_count == element_nodes.Count)
                    {
                        message += " with";
                    }
                    else if (adhocs_element_count == 0)
                    {
                        message += " without";
                    }
                    else
                    {
                        int without_count = element_nodes.Count - adhocs_element_count;
                        message += ".  (" + without_count.ToString().Trim() + ") ";
                        message += "of those elements do not contain any";
                    }
                    message += " adhoc attributes.             \n";
                }
                if (show_prompts)
                    App.ShowMessageBox(message);

            }
            catch
            {
                this.SelectedElementsDoc = null;
            }

            // Runs after failures too, so the prompt is cleared and the buttons match the new
            // selection state.
            this.ClearCommandState();
        }

        /// <summary>
        /// Checks neighbouring pairs in both directions. Mutual containment means each pair has the
        /// same set of name/type/value triples, with order and duplicates ignored, and the chain of
        /// equal pairs makes all elements equal. It returns false for fewer than two elements, for
        /// any element without adhocs, and on any exception.
        /// </summary>
        private bool IfElementAdhocsMatch(XmlDocument elements_doc)
        {
            try
            {
                XmlNodeList element_nodes = elements_doc.SelectNodes("/Elements/Element");

                if (element_nodes.Count < 2)
                    return false;

                for (int i = 0; i < element_nodes.Count - 1; i++)
                {
                    XmlNode element1_node = element_nodes[i];
                    XmlNode element2_node = element_nodes[i + 1];

                    if (IfElementAdhocsMatch(element1_node, element2_node) == false)
                        return false;

                    if (IfElementAdhocsMatch(element2_node, element1_node) == false)
                        return false;
                }
            }
            catch
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// One-way test: true when every child of element1's Adhocs has a child in element2's
        /// Adhocs with equal name, type and value. A missing or empty Adhocs on either side gives
        /// false, so two elements without adhocs never count as matching.
        /// </summary>
        private bool IfElementAdhocsMatch(XmlNode element1_node, XmlNode element2_node)
        {
            XmlNode adhocs1_node = element1_node.SelectSingleNode("./Adhocs");
            if (adhocs1_node == null || adhocs1_node.ChildNodes.Count <= 0)
                return false;

            XmlNode adhocs2_node = element2_node.SelectSingleNode("./Adhocs");
            if (adhocs2_node == null || adhocs2_node.ChildNodes.Count <= 0)
                return false;

            foreach (XmlNode node1 in adhocs1_node.ChildNodes)
            {
                string name1 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node1, "name");
                string type1 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node1, "type");
                string value1 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node1, "value");

                bool found = false;
                foreach (XmlNode node2 in adhocs2_node.ChildNodes)
                {
                    string name2 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node2, "name");
                    string type2 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node2, "type");
                    string value2 = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node2, "value");

                    if (name1 == name2 && type1 == type2 && value1 == value2)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Fills the grid from the first child of /Elements only, however many elements the XML
        /// holds. The copy command also lands here with the source element's XML while
        /// SelectedElementsDoc is left alone, so a later save writes the copied adhocs onto the
        /// selected elements.
        /// </summary>
        internal void SetSelectedAdhocs(string adhocs_xml)
        {
            // Cleared before parsing, so malformed XML leaves an empty grid rather than stale
            // rows.
            App.AdhocsDataSet.Clear();

            try
            {
                XmlDocument elements_doc = new XmlDocument();
                elements_doc.LoadXml(adhocs_xml);

                XmlNode elements_node = elements_doc.SelectSingleNode("/Elements");
                if (elements_node == null || elements_node.ChildNodes.Count <= 0)
                    throw new Exception();

                // ChildNodes[0] is the first child node of any kind, not necessarily an element
                // node.
                XmlNode element_node = elements_node.ChildNodes[0];

                XmlNodeList adhoc_nodes = element_node.SelectNodes("./Adhocs/Adhoc");

                foreach (XmlNode node in adhoc_nodes)
                {
                    string name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "name");
                    string type = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "type");
                    string value = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "value");

                    // These texts fill the EditText and DeleteText columns that the grid's button
                    // columns are bound to.
                    string edit_text = "Edit";
                    string delete_text = "Delete";

                    // AddNew followed by EndEdit commits each row to the shared table, and the
                    // bound view in the grid picks it up.
                    System.Data.DataView v3 = new System.Data.DataView(App.AdhocsDataSet.Tables["Adhocs"]);
                    System.Data.DataRowView view_row = v3.AddNew();

                    view_row["AdhocName"] = name;
                    view_row["AdhocType"] = type;
                    view_row["AdhocValue"] = value;
                    view_row["EditText"] = edit_text;
                    view_row["DeleteText"] = delete_text;

                    view_row.EndEdit();
                }
            }
            catch
            {
            }

            // Clears the copy prompt once the host has replied with the source element.
            ClearCommandState();
        }

        /// <summary>
        /// Serialises the current rows, in view order, into sibling Adhoc elements carrying name,
        /// type and value attributes. It returns the InnerXml of a temporary Adhocs root, so there
        /// is no wrapper element. With no rows, or on any error, it returns an empty string.
        /// </summary>
        private string GetSelectedAdhocs()
        {
            string adhocs_xml = "";

            try
            {
                XmlDocument adhocs_doc = new XmlDocument();
                XmlNode adhocs_node = null;
                adhocs_doc.LoadXml("<Adhocs></Adhocs>");
                adhocs_node = adhocs_doc.SelectSingleNode("/Adhocs");

                // A new view shows only current rows, so rows deleted in the grid are not written.
                System.Data.DataView view1 = new System.Data.DataView(App.AdhocsDataSet.Tables["Adhocs"]);

                for (int i = 0; i < view1.Count; i++)
                {
                    XmlNode node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(adhocs_node, "Adhoc");
                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(node, "name", view1[i]["AdhocName"].ToString());
                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(node, "type", view1[i]["AdhocType"].ToString());
                    BRIVABEX.Helpers.XmlHelper.AppendAttribute(node, "value", view1[i]["AdhocValue"].ToString());
                }

                adhocs_xml = adhocs_node.InnerXml;
            }
            catch
            {
            }

            return adhocs_xml;
        }

        /// <summary>
        /// Sends the whole selection document to the host with a save_mode attribute on the root
        /// and each element's Adhocs content replaced by the grid rows. Elements without an Adhocs
        /// node are sent unchanged. How the mode is applied is decided by the host's receiver.
        /// </summary>
        internal void SaveChanges()
        {
            if (this.SelectedElementsDoc == null)
                return;

            // Same instance as SelectedElementsDoc, so the rewritten adhocs and save_mode stay in
            // the selection; a second save re-sends the already rewritten document.
            XmlDocument save_xml_doc = this.SelectedElementsDoc;
            // The relative path "Elements", evaluated from the document node, matches the root
            // element.
            XmlNode save_elements_node = save_xml_doc.SelectSingleNode("Elements");

            if (save_elements_node == null)
                return;

            if (radSaveModeAppend.Checked)
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(save_elements_node, "save_mode", "Append");
            else
                BRIVABEX.Helpers.XmlHelper.AppendAttribute(save_elements_node, "save_mode", "Replace");

            string adhocs_xml = GetSelectedAdhocs();

            XmlNodeList element_nodes = save_xml_doc.SelectNodes("/Elements/Element");
            if (element_nodes == null)
                return;

            foreach (XmlNode element_node in element_nodes)
            {
                XmlNode adhocs_node = element_node.SelectSingleNode("./Adhocs");

                if (adhocs_node != null)
                    adhocs_node.InnerXml = adhocs_xml;
            }

            string save_xml = save_xml_doc.OuterXml;
            // The message is the "SaveElements:" prefix followed by the XML. The trimmed reply is
            // shown as the count, so a reply of "3" displays "Saved changes to (3) elements."
            string IsSaved = App.SendMessage("SaveElements:" + save_xml);

            string message = "\n   Saved changes to (" + IsSaved.Trim() + ") elements.    \n";
            App.ShowMessageBox(message);
        }

        /// <summary>
        /// Host callback that completes StartCommand_GetElementAdhocs; it loads the source
        /// element's adhocs without changing the selection.
        /// </summary>
        internal void FinishCommand_GetElementAdhocs(string elements_xml)
        {
            SetSelectedAdhocs(elements_xml);
        }

        /// <summary>
        /// Host callback that completes StartCommand_SelectElements; it shows the summary message
        /// box.
        /// </summary>
        internal void FinishCommand_SelectElements(string elements_xml)
        {
            SetSelectedElements(elements_xml);
        }

        #endregion

        #region Form Event Handlers

        /// <summary>
        /// Runs whenever the form gains focus. The first-time work is guarded by FormInitialized,
        /// while UpdateDisplay asks the host for the read-only state on every activation.
        /// </summary>
        private void MainForm_Activated(object sender, EventArgs e)
        {
            if (!this.FormInitialized)
            {
                this.FormInitialized = true;

                //--Display version
                
                string form_version = BRIVABEX.Versioning.VersionInformation.FullVersion;
                // The title keeps the first space-separated token of the version string, cuts a
                // fixed-length prefix from it and trims leading zeros; a remainder of "01.02"
                // shows as "1.02".
                string[] form_version_array = form_version.Split(' ');
                string ver_number = form_version_array[0];
                string remove_text = "Peltelin.Adhocs.";
                ver_number = ver_number.Substring(remove_text.Length);
                this.Text = "PELTELIN Adhoc Manager " + ver_number.TrimStart('0');

                // A selection made before the form opened is passed through
                // App.Messages.RunMessage with the same FinishCommand_SelectElements prefix that
                // the host uses when a pick finishes.
                string sel_elements_xml = App.SendMessage("GetSelectedElements");
                if (sel_elements_xml.Length > 0)
                    App.Messages.RunMessage("FinishCommand_SelectElements:" + sel_elements_xml);
            }
            
            UpdateDisplay();

            // Notifies the application only after the form has refreshed its own state.
            App.MainFormActivated();
        }

        /// <summary>
        /// e.Cancel is set on both paths, so this event never lets the window close by itself;
        /// shutdown goes through the posted host message and App.ExitApplication instead.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (!SaveChangesCheck())
            {
                e.Cancel = true;
                return;
            }
            e.Cancel = true;

            // Posted rather than sent, so no reply is awaited before the application exits.
            App.PostMessage("SendMicroStationKeyin:MDL UNLOAD PELTELIN.ADHOCS");
            App.ExitApplication();
        }

        #endregion

        #region Main Form Commands

        /// <summary>
        /// The prompt is set before posting so the status bar shows the instruction while the host
        /// waits for a pick; the reply arrives in FinishCommand_SelectElements.
        /// </summary>
        private void StartCommand_SelectElements()
        {
            this.Command_Prompt = "Select Elements to Modify > Identify element";
            this.UpdateDisplay();
            App.PostMessage("StartCommand_SelectElements");
        }

        /// <summary>
        /// The reply arrives in FinishCommand_GetElementAdhocs, which fills the grid from the
        /// identified element.
        /// </summary>
        private void StartCommand_GetElementAdhocs()
        {
            this.Command_Prompt = "Copy Adhocs from Element with Adhocs > Identify element";
            this.UpdateDisplay();
            App.PostMessage("StartCommand_GetElementAdhocs");
        }

        /// <summary>
        /// Allows at most 255 rows; at 255 it does nothing, and UpdateDisplay also disables Add New
        /// above 254 grid rows. A blank row is committed before the editor opens, and its ID is
        /// passed as AdhocToEdit.
        /// </summary>
        private void AddNewAttribute()
        {
            System.Data.DataView v3 = new System.Data.DataView(App.AdhocsDataSet.Tables["Adhocs"]);

            if (v3.Count > 254)
                return;
            
            System.Data.DataRowView view_row = v3.AddNew();

            // ID is read before EndEdit; if it does not parse as an integer, no editor opens but
            // the blank row stays in the table.
            string s1 = view_row["ID"].ToString();
            view_row.EndEdit();

            int HighestID = -1;
            if (int.TryParse(s1, out HighestID))
            {
                AdhocEditForm = new EditForm(this.App);
                AdhocEditForm.AdhocToEdit = HighestID;
                App.ShowChildForm(AdhocEditForm);
            }

            this.UpdateDisplay();
        }

        /// <summary>
        /// Empties only the grid; the selection and SavedElementsXml are kept, so Cancel can bring
        /// the rows back. In Append mode an empty grid disables Set, while in Replace mode the save
        /// sends empty Adhocs nodes.
        /// </summary>
        private void ClearAdhocs()
        {
            try
            {
                App.AdhocsDataSet.Clear();
            }
            catch
            {
            }
            this.UpdateDisplay();
        }

        #endregion

        #region Button Events

        /// <summary>
        /// A non-numeric count reply counts as 0 and starts an interactive pick. With a count above
        /// zero the user chooses: Cancel does nothing, No starts a pick, Yes fetches the selection
        /// XML, and an empty reply there also falls back to a pick.
        /// </summary>
        private void btnSelectElement_Click(object sender, EventArgs e)
        {
            string command_prompt = App.SendMessage("GetSelectedElementsCount");

            int slection_count = 0;
            try
            {
                slection_count = Int32.Parse(command_prompt);
            }
            catch
            {
            }

            if (slection_count <= 0)
            {
                this.StartCommand_SelectElements();
                return;
            }

            string message = slection_count.ToString() + " elements in selection set.\n\n";
            message += "Use elements from selection set?";

            // ShowQuestionBox returns the pressed button as text, and the branches below compare
            // against "Cancel" and "No".
            string response = App.ShowQuestionBox(message, "Use selection set?", MessageBoxButtons.YesNoCancel);
            if (response == "Cancel")
                return;

            if (response == "No")
            {
                this.StartCommand_SelectElements();
                return;
            }

            string elements_xml = App.SendMessage("GetSelectedElements");
            if (elements_xml == "")
            {
                this.StartCommand_SelectElements();
                return;
            }

            this.SetSelectedElements(elements_xml);
        }

        private void btnCopyAttributes_Click(object sender, EventArgs e)
        {
            this.StartCommand_GetElementAdhocs();
        }

        private void btnAddNew_Click(object sender, EventArgs e)
        {
            AddNewAttribute();
        }

        private void btnClearAdhocs_Click(object sender, EventArgs e)
        {
            this.ClearAdhocs();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            this.SaveChanges();
        }

        /// <summary>
        /// Reloads the last successful selection without the summary box, discarding grid edits
        /// made since. If nothing was saved, the empty string fails to parse and the selection is
        /// cleared. As the form's CancelButton, this also runs on Esc.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.SetSelectedElements(this.SavedElementsXml, false);
        }

        /// <summary>
        /// Close raises FormClosing, which hands the shutdown to MainForm_FormClosing.
        /// </summary>
        private void btnExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        #region Control Events

        /// <summary>
        /// Row index -1 is the header row. The grid is disabled around the editor and the question
        /// box, then enabled again. Column 0 holds the hidden ID and column 1 the name, following
        /// the column order set in SetupDataGrid.
        /// </summary>
        private void dataGridView1_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0)
                return;

            int id_num = -1;

            // Button columns are found by the Name given in SetupDataGrid, not by position.
            if (e.ColumnIndex == dataGridView1.Columns["btnEditAdhoc"].Index)
            {
                dataGridView1.Enabled = false;
                if (int.TryParse(dataGridView1[0, e.RowIndex].Value.ToString(), out id_num))
                {
                    AdhocEditForm = new EditForm(this.App);
                    AdhocEditForm.AdhocToEdit = id_num;
                    App.ShowChildForm(AdhocEditForm);
                }
                dataGridView1.Enabled = true;
            }

            if (e.ColumnIndex == dataGridView1.Columns["btnDeleteAdhoc"].Index)
            {
                dataGridView1.Enabled = false;

                // Deletion is refused with a message when any of the three status flags is set;
                // editing is not checked against them.
                if (AdhocReadOnlyStatus())
                {
                    dataGridView1.Enabled = true;
                    return;
                }

                if (int.TryParse(dataGridView1[0, e.RowIndex].Value.ToString(), out id_num))
                {
                    string adhoc_name = dataGridView1[1, e.RowIndex].Value.ToString();
                    string message = "\nThis will delete adhoc [" + adhoc_name + "]         \n\nContinue?";

                    string response = App.ShowQuestionBox(message, "Delete Adhoc?", MessageBoxButtons.OKCancel);
                    // The row is removed only when the reply string is exactly "Ok".
                    if (response == "Ok")
                    {
                        // Removing a row from the bound grid deletes it from the table behind the
                        // DataView, so GetSelectedAdhocs no longer writes it.
                        dataGridView1.Rows.Remove(dataGridView1.Rows[e.RowIndex]);
                    }
                }
                dataGridView1.Enabled = true;
            }

            this.UpdateDisplay();
        }

        /// <summary>
        /// With AutoGenerateColumns off, only the six columns added here appear, in the order ID,
        /// Name, Type, Value, Edit, Delete; CellClick relies on indexes 0 and 1. The shared cell
        /// templates give the text and button cells a wheat background.
        /// </summary>
        private void SetupDataGrid()
        {
            string MyFilter = "";
            string MySort = "";

            dataTable = App.AdhocsDataSet.Tables["Adhocs"];
            dataView = new System.Data.DataView(dataTable, MyFilter, MySort, System.Data.DataViewRowState.CurrentRows);

            dataGridView1.AutoGenerateColumns = false;
            dataGridView1.DataSource = dataView;
            dataGridView1.AllowUserToResizeRows = false;

            DataGridViewCell EditCell = new DataGridViewTextBoxCell();
            EditCell.Style.BackColor = System.Drawing.Color.Wheat;

            DataGridViewCell ButtonCell = new DataGridViewButtonCell();
            ButtonCell.Style.BackColor = System.Drawing.Color.Wheat;

            DataGridViewColumn MyColumn = new DataGridViewColumn();
            MyColumn.HeaderText = "ID";
            MyColumn.DataPropertyName = "ID";
            // The ID column is hidden (a width of 0 is below the column's minimum width and throws).
            MyColumn.Visible = false;
            MyColumn.Resizable = DataGridViewTriState.False;
            MyColumn.CellTemplate = EditCell;
            dataGridView1.Columns.Add(MyColumn);

            MyColumn = new DataGridViewColumn();
            MyColumn.HeaderText = "Name";
            MyColumn.DataPropertyName = "AdhocName";
            MyColumn.Width = 165;
            MyColumn.CellTemplate = EditCell;
            dataGridView1.Columns.Add(MyColumn);

            MyColumn = new DataGridViewColumn();
            MyColumn.HeaderText = "Type";
            MyColumn.DataPropertyName = "AdhocType";
            MyColumn.Width = 60;
            MyColumn.CellTemplate = EditCell;
            dataGridView1.Columns.Add(MyColumn);

            MyColumn = new DataGridViewColumn();
            MyColumn.HeaderText = "Value";
            MyColumn.DataPropertyName = "AdhocValue";
            MyColumn.Width = 300;
            MyColumn.CellTemplate = EditCell;
            dataGridView1.Columns.Add(MyColumn);

            DataGridViewButtonColumn EditButtonColumn = new DataGridViewButtonColumn();
            EditButtonColumn.HeaderText = "Edit";
            EditButtonColumn.Name = "btnEditAdhoc";
            EditButtonColumn.DataPropertyName = "EditText";
            EditButtonColumn.UseColumnTextForButtonValue = true;
            EditButtonColumn.CellTemplate = ButtonCell;
            EditButtonColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
            dataGridView1.Columns.Add(EditButtonColumn);

            EditButtonColumn = new DataGridViewButtonColumn();
            EditButtonColumn.HeaderText = "Delete";
            EditButtonColumn.Name = "btnDeleteAdhoc";
            EditButtonColumn.DataPropertyName = "DeleteText";
            EditButtonColumn.UseColumnTextForButtonValue = true;
            EditButtonColumn.CellTemplate = ButtonCell;
            EditButtonColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
            dataGridView1.Columns.Add(EditButtonColumn);

        }

        #endregion

        #region Read/Write Check and Save Confirmation

        /// <summary>
        /// Recomputes control state from current data. Select is disabled while the host reports
        /// the file read-only ("True"). Set needs a selection and, in Append mode, at least one
        /// grid row. Add New is disabled above 254 rows. Each call sends one query to the host.
        /// </summary>
        private void UpdateDisplay()
        {
            int selected_element_count = 0;

            if (this.SelectedElementsDoc != null)
            {
                try
                {
                    XmlNodeList element_nodes = this.SelectedElementsDoc.SelectNodes("/Elements/Element");
                    selected_element_count = element_nodes.Count;
                }
                catch
                {
                    selected_element_count = 0;
                }
            }

            btnSelectElement.Enabled = true;
            string DgnReadOnly = App.SendMessage("GetDesignFileReadOnly");
            if (DgnReadOnly == "True")
            {
                btnSelectElement.Enabled = false;
            }

            if (selected_element_count > 0)
            {
                btnSave.Enabled = true;

                if (radSaveModeAppend.Checked)
                {
                    if (dataGridView1.RowCount <= 0)
                        this.btnSave.Enabled = false;
                }

            }
            else
            {
                btnSave.Enabled = false;
            }

            if (dataGridView1.RowCount > 254)
                this.btnAddNew.Enabled = false;
            else
                this.btnAddNew.Enabled = true;

            if (Command_Prompt != "")
                toolStripStatusLabelMessage.Text = Command_Prompt;
            else
            {
                // Example status texts: "1 element selected to modify" and "0 elements selected to
                // modify".
                string message = selected_element_count.ToString();

                if (selected_element_count == 1)
                    message += " element selected to modify";
                else
                    message += " elements selected to modify";

                toolStripStatusLabelMessage.Text = message;
            }

            // The status indicators are hidden and the ID label emptied on every refresh, whatever
            // the flags hold.
            toolStripStatusLabelReadOnly.Visible = false;
            toolStripStatusLabelRefFile.Visible = false;
            toolStripStatusLabelLocked.Visible = false;

            toolStripStatusLabelID.Text = "";
        }

        /// <summary>
        /// Builds one message from the three flags, shows it and returns true when any flag is set.
        /// Read-only with reference gives "...Element is in a read-only reference file."; read-only
        /// alone gives "...in a read-only file."; locked alone gives "...Element is locked."; any
        /// other flag plus locked appends "  And the element is locked."
        /// </summary>
        private bool AdhocReadOnlyStatus()
        {
            bool status_not_good = false;
            string message1 = "Unable to modify Adhocs.  \n\nElement is ";
            string message = "";

            if (this.ReadOnly_File)
            {
                status_not_good = true;
                message = message1 + "in a read-only";
                if (!this.Reference_File)
                    message = message + " file.";
            }

            if (this.Reference_File)
            {
                status_not_good = true;
                if (!this.ReadOnly_File)
                    message = message1 + "in a";

                message = message + " reference file.";
            }

            if (this.Locked_Element)
            {
                status_not_good = true;
                if (message.Length > 0)
                    message = message + "  And the element is locked.";
                else
                    message = message1 + "locked.";
            }

            if (status_not_good)
                App.ShowMessageBox(message);

            return status_not_good;
        }

        /// <summary>
        /// Returns true unconditionally, so FormClosing always continues to the shutdown path.
        /// </summary>
        private bool SaveChangesCheck()
        {
            return true;
        }

        /// <summary>
        /// Both radio handlers refresh so the Append-mode rule for enabling Set is reapplied on
        /// every switch.
        /// </summary>
        private void radSaveModeAppend_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDisplay();
        }

        private void radSaveModeReplace_CheckedChanged(object sender, EventArgs e)
        {
            UpdateDisplay();
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Notable settings: the grid is read-only and forbids user add and delete, so every change
        /// goes through the buttons. Append starts checked, Enter triggers Set through
        /// AcceptButton, and Esc triggers Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.btnSelectElement = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.btnAddNew = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.btnClearAdhocs = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabelMessage = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabelID = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabelReadOnly = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabelRefFile = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabelLocked = new System.Windows.Forms.ToolStripStatusLabel();
            this.radSaveModeAppend = new System.Windows.Forms.RadioButton();
            this.radSaveModeReplace = new System.Windows.Forms.RadioButton();
            this.grpSaveMode = new System.Windows.Forms.GroupBox();
            this.btnExit = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.panel1.SuspendLayout();
            this.statusStrip.SuspendLayout();
            this.grpSaveMode.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnSelectElement
            // 
            this.btnSelectElement.BackColor = System.Drawing.SystemColors.Control;
            this.btnSelectElement.Location = new System.Drawing.Point(4, 7);
            this.btnSelectElement.Name = "btnSelectElement";
            this.btnSelectElement.Size = new System.Drawing.Size(160, 26);
            this.btnSelectElement.TabIndex = 0;
            this.btnSelectElement.Text = "Select Element(s) to &Modify";
            this.btnSelectElement.UseVisualStyleBackColor = false;
            this.btnSelectElement.Click += new System.EventHandler(this.btnSelectElement_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCopy.BackColor = System.Drawing.SystemColors.Control;
            this.btnCopy.Image = ((System.Drawing.Image)(resources.GetObject("btnCopy.Image")));
            this.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCopy.Location = new System.Drawing.Point(390, 7);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(80, 26);
            this.btnCopy.TabIndex = 1;
            this.btnCopy.Text = "      Cop&y";
            this.btnCopy.UseVisualStyleBackColor = false;
            this.btnCopy.Click += new System.EventHandler(this.btnCopyAttributes_Click);
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Location = new System.Drawing.Point(4, 39);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.ReadOnly = true;
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView1.Size = new System.Drawing.Size(636, 202);
            this.dataGridView1.TabIndex = 3;
            this.dataGridView1.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellClick);
            // 
            // btnAddNew
            // 
            this.btnAddNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAddNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnAddNew.Image = ((System.Drawing.Image)(resources.GetObject("btnAddNew.Image")));
            this.btnAddNew.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAddNew.Location = new System.Drawing.Point(474, 7);
            this.btnAddNew.Name = "btnAddNew";
            this.btnAddNew.Size = new System.Drawing.Size(80, 26);
            this.btnAddNew.TabIndex = 2;
            this.btnAddNew.Text = "      Add &New";
            this.btnAddNew.UseVisualStyleBackColor = false;
            this.btnAddNew.Click += new System.EventHandler(this.btnAddNew_Click);
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.BackColor = System.Drawing.Color.Gainsboro;
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.btnClearAdhocs);
            this.panel1.Controls.Add(this.btnAddNew);
            this.panel1.Controls.Add(this.btnSelectElement);
            this.panel1.Controls.Add(this.btnCopy);
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(647, 38);
            this.panel1.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(342, 14);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(46, 13);
            this.label1.TabIndex = 4;
            this.label1.Text = "Adhocs:";
            // 
            // btnClearAdhocs
            // 
            this.btnClearAdhocs.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClearAdhocs.BackColor = System.Drawing.SystemColors.Control;
            this.btnClearAdhocs.Image = ((System.Drawing.Image)(resources.GetObject("btnClearAdhocs.Image")));
            this.btnClearAdhocs.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnClearAdhocs.Location = new System.Drawing.Point(558, 7);
            this.btnClearAdhocs.Name = "btnClearAdhocs";
            this.btnClearAdhocs.Size = new System.Drawing.Size(80, 26);
            this.btnClearAdhocs.TabIndex = 3;
            this.btnClearAdhocs.Text = "      Clea&r";
            this.btnClearAdhocs.UseVisualStyleBackColor = false;
            this.btnClearAdhocs.Click += new System.EventHandler(this.btnClearAdhocs_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Image = ((System.Drawing.Image)(resources.GetObject("btnCancel.Image")));
            this.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCancel.Location = new System.Drawing.Point(316, 252);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 26);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "      &Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSave.Image = ((System.Drawing.Image)(resources.GetObject("btnSave.Image")));
            this.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnSave.Location = new System.Drawing.Point(232, 252);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(80, 26);
            this.btnSave.TabIndex = 7;
            this.btnSave.Text = "    &Set";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // statusStrip
            // 
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabelMessage,
            this.toolStripStatusLabelID,
            this.toolStripStatusLabelReadOnly,
            this.toolStripStatusLabelRefFile,
            this.toolStripStatusLabelLocked});
            this.statusStrip.Location = new System.Drawing.Point(0, 284);
            this.statusStrip.Name = "statusStrip";
            this.statusStrip.Size = new System.Drawing.Size(644, 22);
            this.statusStrip.TabIndex = 5;
            this.statusStrip.Text = "statusStrip1";
            // 
            // toolStripStatusLabelMessage
            // 
            this.toolStripStatusLabelMessage.Name = "toolStripStatusLabelMessage";
            this.toolStripStatusLabelMessage.Size = new System.Drawing.Size(358, 17);
            this.toolStripStatusLabelMessage.Spring = true;
            this.toolStripStatusLabelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // toolStripStatusLabelID
            // 
            this.toolStripStatusLabelID.Name = "toolStripStatusLabelID";
            this.toolStripStatusLabelID.Size = new System.Drawing.Size(70, 17);
            this.toolStripStatusLabelID.Text = "Element ID: ";
            // 
            // toolStripStatusLabelReadOnly
            // 
            this.toolStripStatusLabelReadOnly.Image = ((System.Drawing.Image)(resources.GetObject("toolStripStatusLabelReadOnly.Image")));
            this.toolStripStatusLabelReadOnly.Name = "toolStripStatusLabelReadOnly";
            this.toolStripStatusLabelReadOnly.Size = new System.Drawing.Size(79, 17);
            this.toolStripStatusLabelReadOnly.Text = "Read-Only";
            this.toolStripStatusLabelReadOnly.ToolTipText = "Element in read-only file.";
            // 
            // toolStripStatusLabelRefFile
            // 
            this.toolStripStatusLabelRefFile.Image = ((System.Drawing.Image)(resources.GetObject("toolStripStatusLabelRefFile.Image")));
            this.toolStripStatusLabelRefFile.Name = "toolStripStatusLabelRefFile";
            this.toolStripStatusLabelRefFile.Size = new System.Drawing.Size(61, 17);
            this.toolStripStatusLabelRefFile.Text = "Ref File";
            this.toolStripStatusLabelRefFile.ToolTipText = "Element in reference file.";
            // 
            // toolStripStatusLabelLocked
            // 
            this.toolStripStatusLabelLocked.Image = ((System.Drawing.Image)(resources.GetObject("toolStripStatusLabelLocked.Image")));
            this.toolStripStatusLabelLocked.Name = "toolStripStatusLabelLocked";
            this.toolStripStatusLabelLocked.Size = new System.Drawing.Size(61, 17);
            this.toolStripStatusLabelLocked.Text = "Locked";
            this.toolStripStatusLabelLocked.ToolTipText = "Element is locked.";
            // 
            // radSaveModeAppend
            // 
            this.radSaveModeAppend.AutoSize = true;
            this.radSaveModeAppend.Checked = true;
            this.radSaveModeAppend.Location = new System.Drawing.Point(75, 10);
            this.radSaveModeAppend.Name = "radSaveModeAppend";
            this.radSaveModeAppend.Size = new System.Drawing.Size(62, 17);
            this.radSaveModeAppend.TabIndex = 5;
            this.radSaveModeAppend.TabStop = true;
            this.radSaveModeAppend.Text = "A&ppend";
            this.radSaveModeAppend.UseVisualStyleBackColor = true;
            this.radSaveModeAppend.CheckedChanged += new System.EventHandler(this.radSaveModeAppend_CheckedChanged);
            // 
            // radSaveModeReplace
            // 
            this.radSaveModeReplace.AutoSize = true;
            this.radSaveModeReplace.Location = new System.Drawing.Point(145, 10);
            this.radSaveModeReplace.Name = "radSaveModeReplace";
            this.radSaveModeReplace.Size = new System.Drawing.Size(65, 17);
            this.radSaveModeReplace.TabIndex = 6;
            this.radSaveModeReplace.TabStop = true;
            this.radSaveModeReplace.Text = "R&eplace";
            this.radSaveModeReplace.UseVisualStyleBackColor = true;
            this.radSaveModeReplace.CheckedChanged += new System.EventHandler(this.radSaveModeReplace_CheckedChanged);
            // 
            // grpSaveMode
            // 
            this.grpSaveMode.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.grpSaveMode.Controls.Add(this.radSaveModeAppend);
            this.grpSaveMode.Controls.Add(this.radSaveModeReplace);
            this.grpSaveMode.Location = new System.Drawing.Point(7, 247);
            this.grpSaveMode.Name = "grpSaveMode";
            this.grpSaveMode.Size = new System.Drawing.Size(219, 32);
            this.grpSaveMode.TabIndex = 4;
            this.grpSaveMode.TabStop = false;
            this.grpSaveMode.Text = "Set Mode";
            // 
            // btnExit
            // 
            this.btnExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnExit.Image = ((System.Drawing.Image)(resources.GetObject("btnExit.Image")));
            this.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnExit.Location = new System.Drawing.Point(558, 252);
            this.btnExit.Name = "btnExit";
            this.btnExit.Size = new System.Drawing.Size(80, 26);
            this.btnExit.TabIndex = 9;
            this.btnExit.Text = "      E&xit";
            this.btnExit.UseVisualStyleBackColor = true;
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // MainForm
            // 
            this.AcceptButton = this.btnSave;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(644, 306);
            this.Controls.Add(this.btnExit);
            this.Controls.Add(this.grpSaveMode);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.statusStrip);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.dataGridView1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(502, 180);
            this.Name = "MainForm";
            this.Text = "PELTELIN Adhoc Manager";
            this.Activated += new System.EventHandler(this.MainForm_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.grpSaveMode.ResumeLayout(false);
            this.grpSaveMode.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Button btnSelectElement;
        private System.Windows.Forms.Button btnCopy;
        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.Button btnAddNew;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.StatusStrip statusStrip;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelMessage;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelID;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelReadOnly;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelRefFile;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabelLocked;
        /// <summary>
        /// Only this button's Checked state decides the save mode; whenever it is unchecked,
        /// SaveChanges writes "Replace".
        /// </summary>
        private System.Windows.Forms.RadioButton radSaveModeAppend;
        private System.Windows.Forms.RadioButton radSaveModeReplace;
        private System.Windows.Forms.GroupBox grpSaveMode;
        private System.Windows.Forms.Button btnExit;
        private System.Windows.Forms.Button btnClearAdhocs;
        private System.Windows.Forms.Label label1;

        #endregion

    }

}
