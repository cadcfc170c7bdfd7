/*
 * Edits a list of pay items shown in a data-bound grid, checks each new entry against a shared
 * AECMERGE XML catalogue and saves the list as XML. The unit of measure list comes from the
 * catalogue, and picking a unit reloads the three compute method lists for that unit. The entry
 * panel has two modes: Add, which builds a record from the inputs and rejects ids already in the
 * catalogue or the list, and Edit, which locks the id and replaces the matching record. Every
 * change rebinds a fresh sorted list and sets the static unsavedChanges flag, which Open, Save and
 * FormClosing read to decide whether to prompt. The static admin flag switches saving between the
 * fixed project file and a file dialog.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;
using System.IO;

namespace PayItemEditor
{
    public partial class PayItemEditorForm : Form
    {
        /// <summary>
        /// Static, so the flag is shared by every instance of the form in the process; the login
        /// handler only reads it after the login dialog closes.
        /// </summary>
        internal static bool admin = false;
        /// <summary>
        /// Static and shared like admin; add, update and delete set it, and a successful save or an
        /// opened file clears it.
        /// </summary>
        internal static bool unsavedChanges = false;
        /// <summary>
        /// Static default path for the catalogue; the two-argument constructor overwrites it for
        /// all instances, not just the one it builds.
        /// </summary>
        internal static string AecMergeFilePath = PELTELINConnect2026Environment.OrganizationDirectoryReg + @"PELTELIN\Asset Manager\AECMERGE.xml";
        /// <summary>
        /// Stays null when the parameterless constructor is used, which makes Load skip opening a
        /// file and makes Save always show the file dialog.
        /// </summary>
        internal string ProjectSpecificPayItemsFilePath;

        public PayItemEditorForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// worksetRoot is joined to the relative part with no separator added, so it must already
        /// end in a backslash; "C:\W\" gives "C:\W\_Meta_Info\ProjectSpecificPayItems.xml".
        /// </summary>
        public PayItemEditorForm(string worksetRoot, string aecMergeFilePath)
        {
            InitializeComponent();
            ProjectSpecificPayItemsFilePath = $@"{worksetRoot}_Meta_Info\ProjectSpecificPayItems.xml";
            AecMergeFilePath = aecMergeFilePath;
        }

        #region Form Load
        /// <summary>
        /// An empty list is bound first so the grid and the later (List&lt;PayItemDisplayData&gt;)
        /// casts work even when no project file is opened.
        /// </summary>
        private void PayItemEditorForm_Load(object sender, EventArgs e)
        {
            var payItemDisplayDataList = new List<PayItemDisplayData>();
            // DataSource must stay a List<PayItemDisplayData>, because add, update and save all
            // cast it back to that type.
            payItemDisplayDataBindingSource.DataSource = payItemDisplayDataList;
            LoadUnitOfMeasureComboBox();

            // If the assembly has no version the null-conditional leaves an empty string, giving
            // "(v)" in the title.
            Text = $"Pay Item Editor (v{System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString()})";

            // The project file is opened only when a path was supplied and the file exists, so a
            // new workset starts with an empty grid and no error.
            if (!String.IsNullOrEmpty(ProjectSpecificPayItemsFilePath))
            {
                if (File.Exists(ProjectSpecificPayItemsFilePath))
                {
                    OpenProjectSpecificPayItemFile();
                }
            }
        }
        #endregion

        #region Load Methods

        /// <summary>
        /// The list is rebuilt from the catalogue each time, with no item selected, so the user
        /// must pick a unit to trigger the compute method loads.
        /// </summary>
        private void LoadUnitOfMeasureComboBox()
        {
            try
            {
                // The catalogue is reread from disk on every call; an unreadable or missing file
                // lands in the catch and leaves the combo as it was.
                var aecMergeXml = XDocument.Load(PayItemEditorForm.AecMergeFilePath);

                // Query for attribute values
                var payItemDisplayData = from item in aecMergeXml.Descendants("PayItem").Where(item => !string.IsNullOrWhiteSpace(item.Element("UnitOfMeasure").Attribute("units").Value))
                                         orderby item.Element("UnitOfMeasure").Attribute("units").Value
                                         select item.Element("UnitOfMeasure").Attribute("units").Value;


                // The query is deferred, so a PayItem without a UnitOfMeasure element or units
                // attribute throws only when Any() runs, after the items have been cleared.
                var unitOfMeasureList = new List<string>();
                comboBoxUnitOfMeasure.Items.Clear();

                if (payItemDisplayData.Any())
                {
                    // Distinct keeps the first of each value in the sorted order, so units "LF",
                    // "EA", "LF" end up as EA, LF.
                    foreach (var unitOfMeasure in payItemDisplayData.Distinct())
                    {
                        unitOfMeasureList.Add(unitOfMeasure);
                        comboBoxUnitOfMeasure.Items.Add(unitOfMeasure);
                    }
                }
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to load Units of Measure from {PayItemEditorForm.AecMergeFilePath}\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Lists the distinct compute methods of every catalogue pay item whose units attribute
        /// equals the unit combo's current text, sorted, and preselects the first.
        /// </summary>
        private void LoadComputeMethodComboBox()
        {
            try
            {
                var aecMergeXml = XDocument.Load(PayItemEditorForm.AecMergeFilePath);

                // Query for attribute values
                var computeMethodList = from item in aecMergeXml.Descendants("PayItem").Where(item => item.Element("UnitOfMeasure").Attribute("units").Value == this.comboBoxUnitOfMeasure.Text)
                                        orderby item.Element("ComputeMethod").Value
                                        select item.Element("ComputeMethod").Value;


                var displayDataList = new List<string>();
                comboBoxComputeMethod.Items.Clear();

                // When no catalogue item has the chosen unit, the list stays empty and
                // SelectedIndex is not set, since index 0 would be out of range.
                if (computeMethodList.Any())
                {
                    foreach (var computeMethod in computeMethodList.Distinct())
                    {
                        displayDataList.Add(computeMethod);
                        comboBoxComputeMethod.Items.Add(computeMethod);
                    }

                    comboBoxComputeMethod.SelectedIndex = 0;
                }
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to load Compute Methods from {PayItemEditorForm.AecMergeFilePath}\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Same as the compute method load but reads ComputeMethod3D; each load reparses the whole
        /// file, so one unit change reads it three times.
        /// </summary>
        private void LoadComputeMethod3DComboBox()
        {
            try
            {
                var aecMergeXml = XDocument.Load(PayItemEditorForm.AecMergeFilePath);

                // Query for attribute values
                var computeMethodList = from item in aecMergeXml.Descendants("PayItem").Where(item => item.Element("UnitOfMeasure").Attribute("units").Value == this.comboBoxUnitOfMeasure.Text)
                                        orderby item.Element("ComputeMethod3D").Value
                                        select item.Element("ComputeMethod3D").Value;


                var displayDataList = new List<string>();
                comboBoxComputeMethod3D.Items.Clear();

                if (computeMethodList.Any())
                {
                    foreach (var computeMethod in computeMethodList.Distinct())
                    {
                        displayDataList.Add(computeMethod);
                        comboBoxComputeMethod3D.Items.Add(computeMethod);
                    }

                    comboBoxComputeMethod3D.SelectedIndex = 0;
                }
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to load 3D Compute Methods from {PayItemEditorForm.AecMergeFilePath}\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Same pattern for ComputeMethodDescription; a matched PayItem lacking this element throws
        /// and is reported by the catch.
        /// </summary>
        private void LoadComputeMethodDescriptionComboBox()
        {
            try
            {
                var aecMergeXml = XDocument.Load(PayItemEditorForm.AecMergeFilePath);

                // Query for attribute values
                var computeMethodDescriptionList = from item in aecMergeXml.Descendants("PayItem").Where(item => item.Element("UnitOfMeasure").Attribute("units").Value == this.comboBoxUnitOfMeasure.Text)
                                                   orderby item.Element("ComputeMethodDescription").Value
                                                   select item.Element("ComputeMethodDescription").Value;


                var displayDataList = new List<string>();
                comboBoxComputeMethodDescription.Items.Clear();

                if (computeMethodDescriptionList.Any())
                {
                    foreach (var computeMethodDescription in computeMethodDescriptionList.Distinct())
                    {
                        displayDataList.Add(computeMethodDescription);
                        comboBoxComputeMethodDescription.Items.Add(computeMethodDescription);
                    }

                    comboBoxComputeMethodDescription.SelectedIndex = 0;
                }
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to load Compute Method Descriptions from {PayItemEditorForm.AecMergeFilePath}\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        #endregion
        #region Validate
        /// <summary>
        /// Builds a record from the entry panel; the id is the first box zero-padded to 4 plus the
        /// other two space-padded to 3, so "12", "5", "" gives "0012  5   ".
        /// </summary>
        private PayItemDisplayData GetPayItemDisplayData()
        {
            PayItemDisplayData payItemDisplayData = new PayItemDisplayData();

            // The id is always at least ten characters here, which the Edit handler relies on when
            // it splits an id back into 4, 3 and 3 characters.
            payItemDisplayData.PayItemId = this.textBoxPayItemId1.Text.PadLeft(4, '0') +
                                          this.textBoxPayItemId2.Text.PadLeft(3) +
                                          this.textBoxPayItemId3.Text.PadLeft(3);
            payItemDisplayData.PayItemDescription = this.textBoxPayItemDescription.Text;
            payItemDisplayData.GroupId = this.comboBoxGroupId.Text;
            payItemDisplayData.UnitOfMeasure = this.comboBoxUnitOfMeasure.Text;
            payItemDisplayData.ComputeMethod = this.comboBoxComputeMethod.Text;
            payItemDisplayData.ComputeMethod3D = this.comboBoxComputeMethod3D.Text;
            payItemDisplayData.ComputeMethodDescription = this.comboBoxComputeMethodDescription.Text;

            // Only the leading four characters of the group entry are kept, so "0100 - Structures"
            // becomes "0100"; an empty selection stays empty.
            if (payItemDisplayData.GroupId.Length > 4)
            {
                payItemDisplayData.GroupId = payItemDisplayData.GroupId.Substring(0, 4);
            }

            return payItemDisplayData;
        }
        /// <summary>
        /// Returns an empty string when every required field has text; otherwise each problem adds
        /// its own line, and callers test the result with IsNullOrWhiteSpace.
        /// </summary>
        private static String ValidatePayItemDisplayData(PayItemDisplayData payItemDisplayData)
        {
            String errorMessage = "";

            if (string.IsNullOrWhiteSpace(payItemDisplayData.PayItemId))
            {
                errorMessage = errorMessage + "\nPay Item Id cannot be left blank\n";
            }
            if (string.IsNullOrWhiteSpace(payItemDisplayData.PayItemDescription))
            {
                errorMessage = errorMessage + "\nPay Item Description cannot be left blank\n";
            }
            if (string.IsNullOrWhiteSpace(payItemDisplayData.GroupId))
            {
                errorMessage = errorMessage + "\nGroup Id cannot be left blank\n";
            }
            if (string.IsNullOrWhiteSpace(payItemDisplayData.UnitOfMeasure))
            {
                errorMessage = errorMessage + "\nUnit of Measure cannot be left blank\n";
            }
            // Compute Method 3D is the one field of the record not checked here, so it may be
            // saved blank.
            if (string.IsNullOrWhiteSpace(payItemDisplayData.ComputeMethod))
            {
                errorMessage = errorMessage + "\nCompute Method cannot be left blank\n";
            }
            if (string.IsNullOrWhiteSpace(payItemDisplayData.ComputeMethodDescription))
            {
                errorMessage = errorMessage + "\nCompute Method Description cannot be left blank\n";
            }

            return errorMessage;
        }
        #endregion
        #region Modify Data Grid
        /// <summary>
        /// Puts the panel back into Add mode: clears the inputs, reloads units from the catalogue,
        /// empties the three dependent lists, unlocks the id boxes and swaps Accept for Add.
        /// </summary>
        private void ClearPayItemDisplayData()
        {
            this.groupBoxPayItem.Text = "Add Pay Item";

            this.textBoxPayItemId1.Text = "";
            this.textBoxPayItemId2.Text = "";
            this.textBoxPayItemId3.Text = "";
            this.textBoxPayItemDescription.Text = "";

            this.LoadUnitOfMeasureComboBox();

            this.comboBoxComputeMethod.ResetText();
            this.comboBoxComputeMethod.Items.Clear();

            this.comboBoxComputeMethod3D.ResetText();
            this.comboBoxComputeMethod3D.Items.Clear();

            this.comboBoxComputeMethodDescription.ResetText();
            this.comboBoxComputeMethodDescription.Items.Clear();

            this.textBoxPayItemId1.Enabled = true;
            this.textBoxPayItemId2.Enabled = true;
            this.textBoxPayItemId3.Enabled = true;
            this.buttonAccept.Enabled = false;
            this.buttonAccept.Visible = false;
            this.buttonAdd.Enabled = true;
            this.buttonAdd.Visible = true;
        }
        /// <summary>
        /// Sorting with ToList makes a new list; binding null first makes the BindingSource and
        /// grid rebind to that new instance instead of the old one.
        /// </summary>
        private void AddNewPayItem(PayItemDisplayData payItemDisplayData)
        {
            var payItemDisplayDataList = (List<PayItemDisplayData>)payItemDisplayDataBindingSource.DataSource;
            payItemDisplayDataList.Add(payItemDisplayData);
            payItemDisplayDataList = payItemDisplayDataList.OrderBy(x => x.PayItemId).ToList();
            payItemDisplayDataBindingSource.DataSource = null;
            payItemDisplayDataBindingSource.DataSource = payItemDisplayDataList;

            // Scrolling has to follow the rebind, since the row being sought only exists in the
            // new binding.
            ScrollToModifiedPayItem(payItemDisplayData);
            ClearPayItemDisplayData();
            unsavedChanges = true;
        }
        /// <summary>
        /// Selects the first row whose first column (PayItemId) equals the id and scrolls it to the
        /// top; the final line needs at least one selected row.
        /// </summary>
        private void ScrollToModifiedPayItem(PayItemDisplayData payItemDisplayData)
        {
            foreach (DataGridViewRow dataGridViewRow in dataGridViewPayItems.Rows)
            {
                // Cell values are compared as strings, so the padded ten-character id must match
                // exactly, spaces included.
                if (dataGridViewRow.Cells[0].Value.ToString().Equals(payItemDisplayData.PayItemId))
                {
                    dataGridViewRow.Selected = true;
                    break;
                }
            }

            dataGridViewPayItems.FirstDisplayedScrollingRowIndex = dataGridViewPayItems.SelectedRows[0].Index;
        }
        #endregion
        #region Update Methods
        /// <summary>
        /// The replacement goes through the same remove, add, sort and rebind steps as adding, so
        /// the grid stays ordered by id.
        /// </summary>
        private void UpdateExistingPayItem(PayItemDisplayData payItemDisplayData)
        {
            var payItemDisplayDataList = (List<PayItemDisplayData>)payItemDisplayDataBindingSource.DataSource;
            // The old object is found by its PayItemId, which is locked while editing, and the new
            // one is added in its place.
            var selectedPayItemDisplayData = payItemDisplayDataList.FirstOrDefault(x => x.PayItemId == payItemDisplayData.PayItemId);

            // When no record matched, FirstOrDefault gives null, Remove returns false and the new
            // record is simply added.
            payItemDisplayDataList.Remove(selectedPayItemDisplayData);
            payItemDisplayDataList.Add(payItemDisplayData);
            payItemDisplayDataList = payItemDisplayDataList.OrderBy(x => x.PayItemId).ToList();

            payItemDisplayDataBindingSource.DataSource = null;
            payItemDisplayDataBindingSource.DataSource = payItemDisplayDataList;

            ScrollToModifiedPayItem(payItemDisplayData);
            ClearPayItemDisplayData();
            unsavedChanges = true;
        }
        #endregion

        #region Open and Save Methods
        /// <summary>
        /// Loads the fixed project file without a dialog; unlike OpenPayItemFile it leaves
        /// unsavedChanges and the title alone.
        /// </summary>
        private void OpenProjectSpecificPayItemFile()
        {
            try
            {
                // The wait cursor is restored in finally, so it resets even when reading or
                // converting the file throws.
                Cursor.Current = Cursors.WaitCursor;
                var aecMergeXmlData = AecmergeXmlData.DeserializeAecmergeXmlFile(ProjectSpecificPayItemsFilePath);
                var payItemDisplayDataList = PayItemDataConverter.ConvertAecmergeXmlDataToPayItemDisplayData(aecMergeXmlData);
                payItemDisplayDataBindingSource.DataSource = null;
                payItemDisplayDataBindingSource.DataSource = payItemDisplayDataList;
                this.labelNumPayItems.Text = payItemDisplayDataList.Count.ToString();
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to open Project Specific Pay Item file.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }
        /// <summary>
        /// Shows the open dialog and, only on OK, replaces the whole list with the chosen file's
        /// items, puts the path in the title and clears unsavedChanges.
        /// </summary>
        private void OpenPayItemFile()
        {
            DialogResult result = this.openFileDialog1.ShowDialog();

            if (result == DialogResult.OK)
            {
                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    var aecMergeXmlData = AecmergeXmlData.DeserializeAecmergeXmlFile(this.openFileDialog1.FileName);
                    var payItemDisplayDataList = PayItemDataConverter.ConvertAecmergeXmlDataToPayItemDisplayData(aecMergeXmlData);
                    payItemDisplayDataBindingSource.DataSource = null;
                    payItemDisplayDataBindingSource.DataSource = payItemDisplayDataList;
                    this.Text = $"Pay Item Editor (v{System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString()}) - {this.openFileDialog1.FileName}";
                    this.labelNumPayItems.Text = payItemDisplayDataList.Count.ToString();
                    unsavedChanges = false;
                }
                catch (Exception error)
                {
                    MessageBox.Show($"Unable to open Pay Item file.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
        }
        /// <summary>
        /// Writes the current list to the fixed project path with no dialog; unsavedChanges is
        /// cleared only after SerializeAecmergeXmlFile returns without throwing.
        /// </summary>
        private void SaveProjectSpecificPayItemFile()
        {

            try
            {
                var payItemDisplayDataList = (List<PayItemDisplayData>)payItemDisplayDataBindingSource.DataSource;
                var aecMergeXmlData = PayItemDataConverter.ConvertPayItemDisplayDataToAecmergeXmlData(payItemDisplayDataList);
                AecmergeXmlData.SerializeAecmergeXmlFile(aecMergeXmlData, ProjectSpecificPayItemsFilePath);
                unsavedChanges = false;
                MessageBox.Show("Project Specific Pay Item file successfully saved.", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to save Project Specific Pay Item file.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        /// <summary>
        /// Lets the user choose where to save; cancelling the dialog writes nothing and leaves
        /// unsavedChanges as it was.
        /// </summary>
        private void SavePayItemFile()
        {
            DialogResult result = this.saveFileDialog1.ShowDialog();

            if (result == DialogResult.OK)
            {

                try
                {
                    // The match is case-insensitive and looks at the whole path, folders included,
                    // so "C:\aecmerge_copy\items.xml" is refused for a non-admin too.
                    if (this.saveFileDialog1.FileName.ToLower().Contains("aecmerge") && !admin)
                    {
                        MessageBox.Show("Unable to save Pay Item file.\n\nAdmin access required to save file to ACEMERGE.XML", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // This return inside try skips the write and the success message but keeps
                        // unsavedChanges set.
                        return;
                    }

                    var payItemDisplayDataList = (List<PayItemDisplayData>)payItemDisplayDataBindingSource.DataSource;
                    var aecMergeXmlData = PayItemDataConverter.ConvertPayItemDisplayDataToAecmergeXmlData(payItemDisplayDataList);
                    AecmergeXmlData.SerializeAecmergeXmlFile(aecMergeXmlData, this.saveFileDialog1.FileName);
                    unsavedChanges = false;
                    MessageBox.Show("Pay Item file successfully saved.", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception error)
                {
                    MessageBox.Show($"Unable to save Pay Item file.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
        #endregion
        #region ComboBox Changes
        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // unsavedChanges is cleared once a file is opened, whether or not the user saved. The
            // opened file then replaces the list, so the old edits are dropped without a second prompt.
            if (unsavedChanges)
            {
                DialogResult dialogResult = MessageBox.Show("You have unsaved changes. Do you to save them now?", "Pay Item Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
                if (dialogResult == DialogResult.Yes)
                {
                    SavePayItemFile();
                }
            }

            OpenPayItemFile();
        }
        /// <summary>
        /// Opens the login dialog modally, then shows the Open menu item and the Admin title only
        /// if the shared admin flag is set when it closes.
        /// </summary>
        private void loginToolStripMenuItem_Click(object sender, EventArgs e)
        {
            var adminLoginForm = new AdminLoginForm();
            adminLoginForm.ShowDialog();

            if (admin)
            {
                this.openToolStripMenuItem.Visible = true;
                this.Text = $"Pay Item Editor (v{System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString()}) - Admin";
            }
            else
            {
                this.openToolStripMenuItem.Visible = false;
                this.Text = $"Pay Item Editor (v{System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString()})";
            }
        }
        /// <summary>
        /// Moves focus to the next id box once the box reaches its MaxLength of 4, so typing flows
        /// through the three parts.
        /// </summary>
        private void textBoxPayItemId1_TextChanged(object sender, EventArgs e)
        {
            if (this.textBoxPayItemId1.TextLength == 4)
            {
                this.textBoxPayItemId2.Focus();
            }
        }
        /// <summary>
        /// Same auto-advance for the middle part, whose MaxLength is 3.
        /// </summary>
        private void textBoxPayItemId2_TextChanged(object sender, EventArgs e)
        {
            if (this.textBoxPayItemId2.TextLength == 3)
            {
                this.textBoxPayItemId3.Focus();
            }
        }
        /// <summary>
        /// All three dependent lists filter on the unit combo's text, so each must be reloaded
        /// whenever the unit changes.
        /// </summary>
        private void comboBoxUnitOfMeasure_SelectedIndexChanged(object sender, EventArgs e)
        {
            LoadComputeMethodComboBox();
            LoadComputeMethod3DComboBox();
            LoadComputeMethodDescriptionComboBox();
        }
        #endregion
        #region Button Clicks
        /// <summary>
        /// Builds and validates the record, then refuses it when the id already exists in the
        /// catalogue or in the current list; only a new id is added.
        /// </summary>
        private void buttonAdd_Click(object sender, EventArgs e)
        {

            PayItemDisplayData payItemDisplayData = GetPayItemDisplayData();
            String errorMessage = ValidatePayItemDisplayData(payItemDisplayData);

            if (!string.IsNullOrWhiteSpace(errorMessage))
            {
                MessageBox.Show(errorMessage, "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // The catalogue is reloaded here so the duplicate check sees the file as it is now,
            // not as it was when the units were loaded.
            XDocument aecMergeXml;
            try
            {
                aecMergeXml = XDocument.Load(PayItemEditorForm.AecMergeFilePath);
            }
            catch (Exception error)
            {
                MessageBox.Show($"Unable to load Pay Items from {PayItemEditorForm.AecMergeFilePath}\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Query for attribute values
            var existingPayItemQuery = from item in aecMergeXml.Descendants("PayItem").Where(item => item.Element("PayItemID").Element("ID").Value == payItemDisplayData.PayItemId)
                                       select new PayItemDisplayData
                                       {
                                           // A catalogue item matches only when its ID text equals
                                           // the ten-character padded id exactly; PadRight applies
                                           // only to the copy shown in the details form.
                                           PayItemId = item.Element("PayItemID").Element("ID").Value.PadRight(10),
                                           PayItemDescription = item.Element("PayItemDescription").Value,
                                           GroupId = item.Element("GroupId").Value,
                                           UnitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                                           ComputeMethod = item.Element("ComputeMethod").Value,
                                           ComputeMethod3D = item.Element("ComputeMethod3D").Value,
                                           ComputeMethodDescription = item.Element("ComputeMethodDescription").Value
                                       };

            var existingPayItems = existingPayItemQuery.ToList();
            // Catalogue matches come first, so the details form shows the catalogue copy when the
            // id exists in both places.
            existingPayItems.AddRange(((List<PayItemDisplayData>)payItemDisplayDataBindingSource.DataSource).Where(x => x.PayItemId == payItemDisplayData.PayItemId));

            if (existingPayItems.Count > 0)
            {
                DialogResult result = MessageBox.Show($"Pay Item Already Exists!\n\nWould you like the see the Details?", "Pay Item Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Error);

                if (result == DialogResult.Yes)
                {
                    var displayExistingPayItemForm = new PayItemDisplayForm(existingPayItems.First());
                    displayExistingPayItemForm.ShowDialog();
                }
            }
            else
            {
                try
                {
                    AddNewPayItem(payItemDisplayData);
                }
                catch (Exception error)
                {
                    MessageBox.Show($"Unable to add Pay Item.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
        /// <summary>
        /// Used in Edit mode; the id boxes are locked, so the rebuilt id equals the one being
        /// edited and UpdateExistingPayItem finds the old record.
        /// </summary>
        private void buttonAccept_Click(object sender, EventArgs e)
        {
            PayItemDisplayData payItemDisplayData = GetPayItemDisplayData();
            String errorMessage = ValidatePayItemDisplayData(payItemDisplayData);

            if (!string.IsNullOrWhiteSpace(errorMessage))
            {
                MessageBox.Show(errorMessage, "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // This raw joined id is only for the question text and lacks the padding of the stored
            // id, so "0012", "  5" shows as "0012  5".
            var payItemId = this.textBoxPayItemId1.Text + this.textBoxPayItemId2.Text + this.textBoxPayItemId3.Text;
            DialogResult result = MessageBox.Show($"Are you sure you want to Update Pay Item Number: {payItemId} ?", "Pay Item Editor", MessageBoxButtons.OKCancel, MessageBoxIcon.Question);

            if (result == DialogResult.OK)
            {
                try
                {
                    UpdateExistingPayItem(payItemDisplayData);
                    MessageBox.Show("Pay Item successfully updated.", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                catch (Exception error)
                {
                    MessageBox.Show($"Unable to update Pay Item.\n\nError Message: {error.Message}", "Pay Item Editor", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }
        private void buttonCancel_Click(object sender, EventArgs e)
        {
            this.groupBoxPayItem.Text = "Add Pay Item";
            ClearPayItemDisplayData();
        }
        #endregion
        #region Bottom Button Clicks
        /// <summary>
        /// A right click on a data row selects that row before showing the Edit and Delete menu, so
        /// both handlers act on the clicked row; clicks on headers or empty space give RowIndex -1
        /// and are ignored.
        /// </summary>
        private void dataGridViewPayItems_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                var hitTestInfo = dataGridViewPayItems.HitTest(e.X, e.Y);
                if (hitTestInfo.RowIndex >= 0)
                {
                    dataGridViewPayItems.Rows[hitTestInfo.RowIndex].Selected = true;
                    this.contextMenuStripPayItems.Show(dataGridViewPayItems, new Point(e.X, e.Y));
                }
            }
        }
        /// <summary>
        /// Switches the panel to Edit mode and fills it from the selected row.
        /// </summary>
        private void editToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (dataGridViewPayItems.SelectedRows.Count > 0)
            {
                this.groupBoxPayItem.Text = "Edit Pay Item";

                var payItemDisplayData = (PayItemDisplayData)dataGridViewPayItems.SelectedRows[0].DataBoundItem;
                var payItemId = payItemDisplayData.PayItemId;

                // The id must be at least ten characters, as ids built by GetPayItemDisplayData
                // are; "0012  5   " splits into "0012", "  5" and "   ".
                this.textBoxPayItemId1.Text = payItemId.Substring(0, 4);
                this.textBoxPayItemId2.Text = payItemId.Substring(4, 3);
                this.textBoxPayItemId3.Text = payItemId.Substring(7, 3);
                this.textBoxPayItemDescription.Text = payItemDisplayData.PayItemDescription;

                // Chooses the first group entry starting with the stored four-character id; an
                // empty GroupId matches the first entry, since every string starts with "".
                foreach (string item in this.comboBoxGroupId.Items)
                {
                    if (item.StartsWith(payItemDisplayData.GroupId))
                    {
                        this.comboBoxGroupId.SelectedItem = item;
                        break;
                    }
                }
                // When this changes the selected unit, SelectedIndexChanged reloads all three
                // compute method lists. The compute methods and description must therefore be set
                // after the unit, or the reload would overwrite them.
                this.comboBoxUnitOfMeasure.SelectedItem = payItemDisplayData.UnitOfMeasure;
                this.comboBoxComputeMethod.SelectedItem = payItemDisplayData.ComputeMethod;
                this.comboBoxComputeMethod3D.SelectedItem = payItemDisplayData.ComputeMethod3D;
                this.comboBoxComputeMethodDescription.SelectedItem = payItemDisplayData.ComputeMethodDescription;

                // Locking the id boxes keeps the id fixed, which UpdateExistingPayItem needs to
                // find the record it replaces.
                this.textBoxPayItemId1.Enabled = false;
                this.textBoxPayItemId2.Enabled = false;
                this.textBoxPayItemId3.Enabled = false;
                this.buttonAccept.Enabled = true;
                this.buttonAccept.Visible = true;
                this.buttonAdd.Enabled = false;
                this.buttonAdd.Visible = false;
            }
        }
        /// <summary>
        /// After confirmation, removes the selected row through the grid, whose binding takes the
        /// item out of the data source, then selects the first remaining row if any.
        /// </summary>
        private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (dataGridViewPayItems.SelectedRows.Count > 0)
            {
                var payItemDisplayData = (PayItemDisplayData)dataGridViewPayItems.SelectedRows[0].DataBoundItem;

                DialogResult result = MessageBox.Show($"Are you sure you want to Delete Pay Item Number: {payItemDisplayData.PayItemId}?", "Delete Pay Item",
                    MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);

                if (result == DialogResult.OK)
                {
                    foreach (DataGridViewRow dataGridViewRow in dataGridViewPayItems.SelectedRows)
                    {
                        dataGridViewPayItems.Rows.Remove(dataGridViewRow);
                    }

                    if (dataGridViewPayItems.Rows.Count > 0)
                    {
                        dataGridViewPayItems.Rows[0].Selected = true;

                        var selectedPayItemDisplayData = (PayItemDisplayData)dataGridViewPayItems.SelectedRows[0].DataBoundItem;
                    }

                    // Clearing also leaves Edit mode, so a record that was open for editing cannot
                    // be accepted after it was deleted.
                    ClearPayItemDisplayData();
                    unsavedChanges = true;
                }
            }
        }
        /// <summary>
        /// A non-admin with a project path saves straight to the project file; an admin, or a form
        /// opened without a path, always gets the save dialog.
        /// </summary>
        private void buttonSave_Click(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(ProjectSpecificPayItemsFilePath) && !admin)
            {
                SaveProjectSpecificPayItemFile();
            }
            else
            {
                SavePayItemFile();
            }
        }
        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        /// <summary>
        /// Answering No lets the form close and drops the edits; answering Yes saves by the admin
        /// flag alone and then cancels this close.
        /// </summary>
        private void PayItemEditorForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (unsavedChanges)
            {
                DialogResult dialogResult = MessageBox.Show("You have unsaved changes. Do you to save them now?", "Pay Item Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Warning);
                if (dialogResult == DialogResult.Yes)
                {
                    if (admin)
                    {
                        SavePayItemFile();
                    }
                    else
                    {
                        SaveProjectSpecificPayItemFile();
                    }

                    // The close is cancelled after saving, so the user has to close again; if the
                    // save worked, unsavedChanges is now false and that second close goes through
                    // without a prompt.
                    e.Cancel = true;
                }
            }
        }
    }
}
