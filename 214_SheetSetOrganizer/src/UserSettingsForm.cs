/*
 * Shows a settings dialog for the default project directory and for which columns the main form's
 * sheet grid shows. On load it fills the text box and the column check boxes from registry values.
 * Each check box's Tag is matched against a grid column's Name. Apply shows or hides the grid
 * columns, stores the checked tags and the directory, then closes. Cancel closes without writing
 * anything.
 */
namespace SheetSetOrganizer
{
    using PELTELIN.CADD.Civil3D;
    using PELTELIN.CADD.Common;
    using Microsoft.Win32;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Forms;
    public class UserSettingsForm : Form
    {
        /// <summary>
        /// Supplies OpenProjectRegistryPath, the registry location that load and Apply both use for
        /// the directory value.
        /// </summary>
        private Properties.Settings appSettings = Properties.Settings.Default;
        /// <summary>
        /// Set only when the registry already held a non-empty directory; with the fallback path it
        /// keeps its previous value.
        /// </summary>
        public string _defaultProjectDirectory;
        private IContainer components = null;
        public UserSettingsForm()
        {
            this.InitializeComponent();
        }
        private void UserSettingsForm_Load(object sender, EventArgs e)
        {
            try
            {
                // A non-empty stored value wins; an empty result falls back to the environment's
                // projects directory.
                string registryValue = Utilities.ReadFromUserRegistry(this.appSettings.OpenProjectRegistryPath, "DefaultOpenProjectDirectory");
                if (registryValue != "")
                {
                    this.txtDefaultProjectLookupDirectory.Text = registryValue;
                    this._defaultProjectDirectory = this.txtDefaultProjectLookupDirectory.Text;
                }
                else
                {
                    this.txtDefaultProjectLookupDirectory.Text = PELTELINAutoCADEnvironment.ProjectsDirectoryReg;
                }

                // CreateSubKey opens the key or creates it, so a first run gets an empty key
                // rather than a null one, and GetValue then returns null.
                RegistryKey subKey = Registry.CurrentUser.CreateSubKey(Program.mainForm.AppSettings.UserRegistrySheetColumnDisplay);
                string[] selectedColumns = (string[])subKey.GetValue(Program.mainForm.AppSettings.SelectedColumnsRegistryName);
                if (selectedColumns != null)
                {
                    // Every control in the group box is cast to CheckBox. A control of any other
                    // type throws InvalidCastException, which is caught below and shown as a load
                    // error.
                    foreach (Control control in this.groupBoxSheetColumnDisplay.Controls)
                    {
                        CheckBox box = (CheckBox)control;
                        // A box is checked only when its Tag, such as "SheetNumber", appears in
                        // the stored array.
                        if (selectedColumns.Contains<string>(box.Tag.ToString()))
                        {
                            box.Checked = true;
                        }
                        else
                        {
                            box.Checked = false;
                        }
                    }
                }
                else
                {
                    // With no stored selection, all boxes start checked, so every column counts as
                    // shown.
                    foreach (Control control in this.groupBoxSheetColumnDisplay.Controls)
                    {
                        CheckBox box = (CheckBox)control;
                        box.Checked = true;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("An error occurred while loading the User Settings Form: " + ex.Message);
            }
        }

        private void btnProjectDirectoryLookup_Click(object sender, EventArgs e)
        {
            // The browser starts at the main form's current lookup directory, not at the text box
            // value.
            this.folderBrowserDialog1.SelectedPath = Program.mainForm.ProjectLookupDirectory;
            DialogResult dialogResult = this.folderBrowserDialog1.ShowDialog();
            if (dialogResult == DialogResult.OK)
            {
                this.txtDefaultProjectLookupDirectory.Text = this.folderBrowserDialog1.SelectedPath;
            }
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            try
            {
                // Collects the tags of the checked boxes. For example, with only Sheet Number and
                // Sheet Title checked, this gives ["SheetNumber", "SheetTitle"].
                List<string> arrList = new List<string>();
                foreach (Control control in this.groupBoxSheetColumnDisplay.Controls)
                {
                    CheckBox box = (CheckBox)control;
                    if(box.Checked)
                    {
                        arrList.Add(box.Tag.ToString());
                    }
                }
                // Any grid column whose Name matches no collected tag is hidden, including columns
                // that have no check box. With the example list, every column except those two
                // goes invisible.
                foreach (DataGridViewColumn column in Program.mainForm.dataGridViewSheets.Columns)
                {
                    if (arrList.Contains(column.Name))
                    {
                        column.Visible = true;
                    }
                    else
                    {
                        column.Visible = false;
                    }
                }
                // The grid is changed before either value is saved. If a save throws, the columns
                // stay changed while the form stays open with an error message.
                SheetSetOrganizerUtilities.SaveSheetColumnDisplaySettings(arrList.ToArray());
                Utilities.WriteToUserRegistry(this.appSettings.OpenProjectRegistryPath, "DefaultOpenProjectDirectory", this.txtDefaultProjectLookupDirectory.Text);
                // Close is reached only after both writes return.
                base.Close();
            }
            catch (Exception exception)
            {
                MessageBox.Show("An error occurred while saving the selected user settings: " + exception.Message);
            }
        }

        /// <summary>
        /// Closes without touching the grid or the registry, so any edits in the dialog are
        /// dropped.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            base.Close();
        }

        /// <summary>
        /// Disposes the designer container along with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private Label label1;
        private TextBox txtDefaultProjectLookupDirectory;
        private GroupBox groupBox1;
        private GroupBox groupBoxSheetColumnDisplay;
        private CheckBox checkBoxCounty2;
        private CheckBox checkBoxAllowPlotting;
        private CheckBox checkBoxSheetNumber;
        private CheckBox checkBoxDrawnBy;
        private CheckBox checkBoxSheetName;
        private CheckBox checkBoxDrawingCheckedBy;
        private CheckBox checkBoxSheetTitle;
        private CheckBox checkBoxDesignedBy;
        private CheckBox checkBoxSheetDescription;
        private CheckBox checkBoxDesignCheckedBy;
        private CheckBox checkBoxESignature;
        private CheckBox checkBoxComponentName;
        private CheckBox checkBoxRoadNumber;
        private CheckBox checkBoxCounty3;
        private CheckBox checkBoxDSTFilePath;
        private CheckBox checkBoxDWGFilePath;
        private CheckBox checkBoxCounty1;
        private CheckBox checkBoxProjectDescription;
        private CheckBox checkBoxFPID3;
        private CheckBox checkBoxFPID1;
        private CheckBox checkBoxFPID2;
        private Label label3;
        private Label label4;
        private Button btnCancel;
        private Button btnProjectDirectoryLookup;
        private FolderBrowserDialog folderBrowserDialog1;
        private CheckBox checkBoxPlotFilePath;
        private CheckBox checkBoxSignedFile;
        private CheckBox checkBoxStructProjectName;
        private CheckBox checkBoxDSTCreateDate;
        private CheckBox checkBoxDSTModifiedDate;
        private CheckBox checkBoxDWGModifiedDate;
        private CheckBox checkBoxDWGCreateDate;
        private CheckBox checkBoxPFModifiedDate;
        private CheckBox checkBoxPFCreateDate;
        private Button btnApply;
        private CheckBox checkBoxObsolete;
        private CheckBox checkBoxLayoutName;

        /// <summary>
        /// Builds the layout. A check box's Tag is its link to a grid column: a box added here
        /// needs a Tag equal to that column's Name, and it must be added to
        /// groupBoxSheetColumnDisplay for load and Apply to see it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserSettingsForm));
            this.label1 = new System.Windows.Forms.Label();
            this.txtDefaultProjectLookupDirectory = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnProjectDirectoryLookup = new System.Windows.Forms.Button();
            this.groupBoxSheetColumnDisplay = new System.Windows.Forms.GroupBox();
            this.checkBoxPFModifiedDate = new System.Windows.Forms.CheckBox();
            this.checkBoxPFCreateDate = new System.Windows.Forms.CheckBox();
            this.checkBoxDWGModifiedDate = new System.Windows.Forms.CheckBox();
            this.checkBoxDWGCreateDate = new System.Windows.Forms.CheckBox();
            this.checkBoxDSTModifiedDate = new System.Windows.Forms.CheckBox();
            this.checkBoxDSTCreateDate = new System.Windows.Forms.CheckBox();
            this.checkBoxStructProjectName = new System.Windows.Forms.CheckBox();
            this.checkBoxSignedFile = new System.Windows.Forms.CheckBox();
            this.checkBoxPlotFilePath = new System.Windows.Forms.CheckBox();
            this.checkBoxCounty2 = new System.Windows.Forms.CheckBox();
            this.checkBoxAllowPlotting = new System.Windows.Forms.CheckBox();
            this.checkBoxSheetNumber = new System.Windows.Forms.CheckBox();
            this.checkBoxDrawnBy = new System.Windows.Forms.CheckBox();
            this.checkBoxSheetName = new System.Windows.Forms.CheckBox();
            this.checkBoxDrawingCheckedBy = new System.Windows.Forms.CheckBox();
            this.checkBoxSheetTitle = new System.Windows.Forms.CheckBox();
            this.checkBoxDesignedBy = new System.Windows.Forms.CheckBox();
            this.checkBoxSheetDescription = new System.Windows.Forms.CheckBox();
            this.checkBoxDesignCheckedBy = new System.Windows.Forms.CheckBox();
            this.checkBoxESignature = new System.Windows.Forms.CheckBox();
            this.checkBoxComponentName = new System.Windows.Forms.CheckBox();
            this.checkBoxRoadNumber = new System.Windows.Forms.CheckBox();
            this.checkBoxCounty3 = new System.Windows.Forms.CheckBox();
            this.checkBoxDSTFilePath = new System.Windows.Forms.CheckBox();
            this.checkBoxDWGFilePath = new System.Windows.Forms.CheckBox();
            this.checkBoxCounty1 = new System.Windows.Forms.CheckBox();
            this.checkBoxProjectDescription = new System.Windows.Forms.CheckBox();
            this.checkBoxFPID3 = new System.Windows.Forms.CheckBox();
            this.checkBoxFPID1 = new System.Windows.Forms.CheckBox();
            this.checkBoxFPID2 = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.checkBoxObsolete = new System.Windows.Forms.CheckBox();
            this.checkBoxLayoutName = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            this.groupBoxSheetColumnDisplay.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(6, 21);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(135, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Default \"Project\" Directory:";
            // 
            // txtDefaultProjectLookupDirectory
            // 
            this.txtDefaultProjectLookupDirectory.Location = new System.Drawing.Point(147, 18);
            this.txtDefaultProjectLookupDirectory.Name = "txtDefaultProjectLookupDirectory";
            this.txtDefaultProjectLookupDirectory.Size = new System.Drawing.Size(522, 20);
            this.txtDefaultProjectLookupDirectory.TabIndex = 1;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnProjectDirectoryLookup);
            this.groupBox1.Controls.Add(this.txtDefaultProjectLookupDirectory);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new System.Drawing.Point(12, 25);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(705, 50);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Please select a default project directory.";
            // 
            // btnProjectDirectoryLookup
            // 
            this.btnProjectDirectoryLookup.Location = new System.Drawing.Point(675, 17);
            this.btnProjectDirectoryLookup.Name = "btnProjectDirectoryLookup";
            this.btnProjectDirectoryLookup.Size = new System.Drawing.Size(24, 23);
            this.btnProjectDirectoryLookup.TabIndex = 2;
            this.btnProjectDirectoryLookup.Text = "...";
            this.btnProjectDirectoryLookup.UseVisualStyleBackColor = true;
            this.btnProjectDirectoryLookup.Click += new System.EventHandler(this.btnProjectDirectoryLookup_Click);
            // 
            // groupBoxSheetColumnDisplay
            // 
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxLayoutName);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxObsolete);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxPFModifiedDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxPFCreateDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDWGModifiedDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDWGCreateDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDSTModifiedDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDSTCreateDate);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxStructProjectName);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxSignedFile);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxPlotFilePath);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxCounty2);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxAllowPlotting);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxSheetNumber);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDrawnBy);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxSheetName);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDrawingCheckedBy);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxSheetTitle);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDesignedBy);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxSheetDescription);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDesignCheckedBy);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxESignature);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxComponentName);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxRoadNumber);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxCounty3);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDSTFilePath);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxDWGFilePath);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxCounty1);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxProjectDescription);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxFPID3);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxFPID1);
            this.groupBoxSheetColumnDisplay.Controls.Add(this.checkBoxFPID2);
            this.groupBoxSheetColumnDisplay.Location = new System.Drawing.Point(12, 94);
            this.groupBoxSheetColumnDisplay.Name = "groupBoxSheetColumnDisplay";
            this.groupBoxSheetColumnDisplay.Size = new System.Drawing.Size(705, 332);
            this.groupBoxSheetColumnDisplay.TabIndex = 2;
            this.groupBoxSheetColumnDisplay.TabStop = false;
            this.groupBoxSheetColumnDisplay.Text = "Please check the columns to display in the \"Sheets List\" view.";
            // 
            // checkBoxPFModifiedDate
            // 
            this.checkBoxPFModifiedDate.AutoSize = true;
            this.checkBoxPFModifiedDate.Location = new System.Drawing.Point(371, 292);
            this.checkBoxPFModifiedDate.Name = "checkBoxPFModifiedDate";
            this.checkBoxPFModifiedDate.Size = new System.Drawing.Size(132, 17);
            this.checkBoxPFModifiedDate.TabIndex = 27;
            this.checkBoxPFModifiedDate.Tag = "PlotFileModifiedDateStr";
            this.checkBoxPFModifiedDate.Text = "Plot File Modified Date";
            this.checkBoxPFModifiedDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxPFCreateDate
            // 
            this.checkBoxPFCreateDate.AutoSize = true;
            this.checkBoxPFCreateDate.Location = new System.Drawing.Point(371, 259);
            this.checkBoxPFCreateDate.Name = "checkBoxPFCreateDate";
            this.checkBoxPFCreateDate.Size = new System.Drawing.Size(123, 17);
            this.checkBoxPFCreateDate.TabIndex = 26;
            this.checkBoxPFCreateDate.Tag = "PlotFileCreateDateStr";
            this.checkBoxPFCreateDate.Text = "Plot File Create Date";
            this.checkBoxPFCreateDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxDWGModifiedDate
            // 
            this.checkBoxDWGModifiedDate.AutoSize = true;
            this.checkBoxDWGModifiedDate.Location = new System.Drawing.Point(371, 193);
            this.checkBoxDWGModifiedDate.Name = "checkBoxDWGModifiedDate";
            this.checkBoxDWGModifiedDate.Size = new System.Drawing.Size(134, 17);
            this.checkBoxDWGModifiedDate.TabIndex = 24;
            this.checkBoxDWGModifiedDate.Tag = "DwgModifiedDate";
            this.checkBoxDWGModifiedDate.Text = "Drawing Modified Date";
            this.checkBoxDWGModifiedDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxDWGCreateDate
            // 
            this.checkBoxDWGCreateDate.AutoSize = true;
            this.checkBoxDWGCreateDate.Location = new System.Drawing.Point(371, 160);
            this.checkBoxDWGCreateDate.Name = "checkBoxDWGCreateDate";
            this.checkBoxDWGCreateDate.Size = new System.Drawing.Size(125, 17);
            this.checkBoxDWGCreateDate.TabIndex = 23;
            this.checkBoxDWGCreateDate.Tag = "DwgCreateDate";
            this.checkBoxDWGCreateDate.Text = "Drawing Create Date";
            this.checkBoxDWGCreateDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxDSTModifiedDate
            // 
            this.checkBoxDSTModifiedDate.AutoSize = true;
            this.checkBoxDSTModifiedDate.Location = new System.Drawing.Point(371, 94);
            this.checkBoxDSTModifiedDate.Name = "checkBoxDSTModifiedDate";
            this.checkBoxDSTModifiedDate.Size = new System.Drawing.Size(139, 17);
            this.checkBoxDSTModifiedDate.TabIndex = 21;
            this.checkBoxDSTModifiedDate.Tag = "DstModifiedDate";
            this.checkBoxDSTModifiedDate.Text = "SheetSet Modified Date";
            this.checkBoxDSTModifiedDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxDSTCreateDate
            // 
            this.checkBoxDSTCreateDate.AutoSize = true;
            this.checkBoxDSTCreateDate.Location = new System.Drawing.Point(371, 61);
            this.checkBoxDSTCreateDate.Name = "checkBoxDSTCreateDate";
            this.checkBoxDSTCreateDate.Size = new System.Drawing.Size(130, 17);
            this.checkBoxDSTCreateDate.TabIndex = 20;
            this.checkBoxDSTCreateDate.Tag = "DstCreateDate";
            this.checkBoxDSTCreateDate.Text = "SheetSet Create Date";
            this.checkBoxDSTCreateDate.UseVisualStyleBackColor = true;
            // 
            // checkBoxStructProjectName
            // 
            this.checkBoxStructProjectName.AutoSize = true;
            this.checkBoxStructProjectName.Location = new System.Drawing.Point(206, 292);
            this.checkBoxStructProjectName.Name = "checkBoxStructProjectName";
            this.checkBoxStructProjectName.Size = new System.Drawing.Size(141, 17);
            this.checkBoxStructProjectName.TabIndex = 18;
            this.checkBoxStructProjectName.Tag = "StructProjectName";
            this.checkBoxStructProjectName.Text = "Structures Project Name";
            this.checkBoxStructProjectName.UseVisualStyleBackColor = true;
            // 
            // checkBoxSignedFile
            // 
            this.checkBoxSignedFile.AutoSize = true;
            this.checkBoxSignedFile.Location = new System.Drawing.Point(35, 292);
            this.checkBoxSignedFile.Name = "checkBoxSignedFile";
            this.checkBoxSignedFile.Size = new System.Drawing.Size(78, 17);
            this.checkBoxSignedFile.TabIndex = 9;
            this.checkBoxSignedFile.Tag = "Signed";
            this.checkBoxSignedFile.Text = "Signed File";
            this.checkBoxSignedFile.UseVisualStyleBackColor = true;
            // 
            // checkBoxPlotFilePath
            // 
            this.checkBoxPlotFilePath.AutoSize = true;
            this.checkBoxPlotFilePath.Location = new System.Drawing.Point(371, 226);
            this.checkBoxPlotFilePath.Name = "checkBoxPlotFilePath";
            this.checkBoxPlotFilePath.Size = new System.Drawing.Size(88, 17);
            this.checkBoxPlotFilePath.TabIndex = 25;
            this.checkBoxPlotFilePath.Tag = "PlotFilePath";
            this.checkBoxPlotFilePath.Text = "Plot File Path";
            this.checkBoxPlotFilePath.UseVisualStyleBackColor = true;
            // 
            // checkBoxCounty2
            // 
            this.checkBoxCounty2.AutoSize = true;
            this.checkBoxCounty2.Location = new System.Drawing.Point(206, 160);
            this.checkBoxCounty2.Name = "checkBoxCounty2";
            this.checkBoxCounty2.Size = new System.Drawing.Size(65, 17);
            this.checkBoxCounty2.TabIndex = 14;
            this.checkBoxCounty2.Tag = "County2";
            this.checkBoxCounty2.Text = "County2";
            this.checkBoxCounty2.UseVisualStyleBackColor = true;
            // 
            // checkBoxAllowPlotting
            // 
            this.checkBoxAllowPlotting.AutoSize = true;
            this.checkBoxAllowPlotting.Location = new System.Drawing.Point(35, 259);
            this.checkBoxAllowPlotting.Name = "checkBoxAllowPlotting";
            this.checkBoxAllowPlotting.Size = new System.Drawing.Size(89, 17);
            this.checkBoxAllowPlotting.TabIndex = 8;
            this.checkBoxAllowPlotting.Tag = "AllowPlotting";
            this.checkBoxAllowPlotting.Text = "Allow Plotting";
            this.checkBoxAllowPlotting.UseVisualStyleBackColor = true;
            // 
            // checkBoxSheetNumber
            // 
            this.checkBoxSheetNumber.AutoSize = true;
            this.checkBoxSheetNumber.Location = new System.Drawing.Point(35, 61);
            this.checkBoxSheetNumber.Name = "checkBoxSheetNumber";
            this.checkBoxSheetNumber.Size = new System.Drawing.Size(94, 17);
            this.checkBoxSheetNumber.TabIndex = 2;
            this.checkBoxSheetNumber.Tag = "SheetNumber";
            this.checkBoxSheetNumber.Text = "Sheet Number";
            this.checkBoxSheetNumber.UseVisualStyleBackColor = true;
            // 
            // checkBoxDrawnBy
            // 
            this.checkBoxDrawnBy.AutoSize = true;
            this.checkBoxDrawnBy.Location = new System.Drawing.Point(558, 94);
            this.checkBoxDrawnBy.Name = "checkBoxDrawnBy";
            this.checkBoxDrawnBy.Size = new System.Drawing.Size(72, 17);
            this.checkBoxDrawnBy.TabIndex = 30;
            this.checkBoxDrawnBy.Tag = "DrawnBy";
            this.checkBoxDrawnBy.Text = "Drawn By";
            this.checkBoxDrawnBy.UseVisualStyleBackColor = true;
            // 
            // checkBoxSheetName
            // 
            this.checkBoxSheetName.AutoSize = true;
            this.checkBoxSheetName.Location = new System.Drawing.Point(35, 127);
            this.checkBoxSheetName.Name = "checkBoxSheetName";
            this.checkBoxSheetName.Size = new System.Drawing.Size(85, 17);
            this.checkBoxSheetName.TabIndex = 4;
            this.checkBoxSheetName.Tag = "SheetName";
            this.checkBoxSheetName.Text = "Sheet Name";
            this.checkBoxSheetName.UseVisualStyleBackColor = true;
            // 
            // checkBoxDrawingCheckedBy
            // 
            this.checkBoxDrawingCheckedBy.AutoSize = true;
            this.checkBoxDrawingCheckedBy.Location = new System.Drawing.Point(558, 127);
            this.checkBoxDrawingCheckedBy.Name = "checkBoxDrawingCheckedBy";
            this.checkBoxDrawingCheckedBy.Size = new System.Drawing.Size(126, 17);
            this.checkBoxDrawingCheckedBy.TabIndex = 31;
            this.checkBoxDrawingCheckedBy.Tag = "DrawingCheckedBy";
            this.checkBoxDrawingCheckedBy.Text = "Drawing Checked By";
            this.checkBoxDrawingCheckedBy.UseVisualStyleBackColor = true;
            // 
            // checkBoxSheetTitle
            // 
            this.checkBoxSheetTitle.AutoSize = true;
            this.checkBoxSheetTitle.Location = new System.Drawing.Point(35, 94);
            this.checkBoxSheetTitle.Name = "checkBoxSheetTitle";
            this.checkBoxSheetTitle.Size = new System.Drawing.Size(77, 17);
            this.checkBoxSheetTitle.TabIndex = 3;
            this.checkBoxSheetTitle.Tag = "SheetTitle";
            this.checkBoxSheetTitle.Text = "Sheet Title";
            this.checkBoxSheetTitle.UseVisualStyleBackColor = true;
            // 
            // checkBoxDesignedBy
            // 
            this.checkBoxDesignedBy.AutoSize = true;
            this.checkBoxDesignedBy.Location = new System.Drawing.Point(558, 28);
            this.checkBoxDesignedBy.Name = "checkBoxDesignedBy";
            this.checkBoxDesignedBy.Size = new System.Drawing.Size(83, 17);
            this.checkBoxDesignedBy.TabIndex = 28;
            this.checkBoxDesignedBy.Tag = "DesignedBy";
            this.checkBoxDesignedBy.Text = "DesignedBy";
            this.checkBoxDesignedBy.UseVisualStyleBackColor = true;
            // 
            // checkBoxSheetDescription
            // 
            this.checkBoxSheetDescription.AutoSize = true;
            this.checkBoxSheetDescription.Location = new System.Drawing.Point(35, 160);
            this.checkBoxSheetDescription.Name = "checkBoxSheetDescription";
            this.checkBoxSheetDescription.Size = new System.Drawing.Size(110, 17);
            this.checkBoxSheetDescription.TabIndex = 5;
            this.checkBoxSheetDescription.Tag = "SheetDescription";
            this.checkBoxSheetDescription.Text = "Sheet Description";
            this.checkBoxSheetDescription.UseVisualStyleBackColor = true;
            // 
            // checkBoxDesignCheckedBy
            // 
            this.checkBoxDesignCheckedBy.AutoSize = true;
            this.checkBoxDesignCheckedBy.Location = new System.Drawing.Point(558, 61);
            this.checkBoxDesignCheckedBy.Name = "checkBoxDesignCheckedBy";
            this.checkBoxDesignCheckedBy.Size = new System.Drawing.Size(120, 17);
            this.checkBoxDesignCheckedBy.TabIndex = 29;
            this.checkBoxDesignCheckedBy.Tag = "DesignCheckedBy";
            this.checkBoxDesignCheckedBy.Text = "Design Checked By";
            this.checkBoxDesignCheckedBy.UseVisualStyleBackColor = true;
            // 
            // checkBoxESignature
            // 
            this.checkBoxESignature.AutoSize = true;
            this.checkBoxESignature.Location = new System.Drawing.Point(558, 160);
            this.checkBoxESignature.Name = "checkBoxESignature";
            this.checkBoxESignature.Size = new System.Drawing.Size(78, 17);
            this.checkBoxESignature.TabIndex = 32;
            this.checkBoxESignature.Tag = "ESignature";
            this.checkBoxESignature.Text = "ESignature";
            this.checkBoxESignature.UseVisualStyleBackColor = true;
            // 
            // checkBoxComponentName
            // 
            this.checkBoxComponentName.AutoSize = true;
            this.checkBoxComponentName.Location = new System.Drawing.Point(35, 226);
            this.checkBoxComponentName.Name = "checkBoxComponentName";
            this.checkBoxComponentName.Size = new System.Drawing.Size(111, 17);
            this.checkBoxComponentName.TabIndex = 7;
            this.checkBoxComponentName.Tag = "ComponentName";
            this.checkBoxComponentName.Text = "Component Name";
            this.checkBoxComponentName.UseVisualStyleBackColor = true;
            // 
            // checkBoxRoadNumber
            // 
            this.checkBoxRoadNumber.AutoSize = true;
            this.checkBoxRoadNumber.Location = new System.Drawing.Point(206, 226);
            this.checkBoxRoadNumber.Name = "checkBoxRoadNumber";
            this.checkBoxRoadNumber.Size = new System.Drawing.Size(92, 17);
            this.checkBoxRoadNumber.TabIndex = 16;
            this.checkBoxRoadNumber.Tag = "RoadNumber";
            this.checkBoxRoadNumber.Text = "Road Number";
            this.checkBoxRoadNumber.UseVisualStyleBackColor = true;
            // 
            // checkBoxCounty3
            // 
            this.checkBoxCounty3.AutoSize = true;
            this.checkBoxCounty3.Location = new System.Drawing.Point(206, 193);
            this.checkBoxCounty3.Name = "checkBoxCounty3";
            this.checkBoxCounty3.Size = new System.Drawing.Size(65, 17);
            this.checkBoxCounty3.TabIndex = 15;
            this.checkBoxCounty3.Tag = "County3";
            this.checkBoxCounty3.Text = "County3";
            this.checkBoxCounty3.UseVisualStyleBackColor = true;
            // 
            // checkBoxDSTFilePath
            // 
            this.checkBoxDSTFilePath.AutoSize = true;
            this.checkBoxDSTFilePath.Location = new System.Drawing.Point(371, 28);
            this.checkBoxDSTFilePath.Name = "checkBoxDSTFilePath";
            this.checkBoxDSTFilePath.Size = new System.Drawing.Size(114, 17);
            this.checkBoxDSTFilePath.TabIndex = 19;
            this.checkBoxDSTFilePath.Tag = "DstFilePath";
            this.checkBoxDSTFilePath.Text = "SheetSet File Path";
            this.checkBoxDSTFilePath.UseVisualStyleBackColor = true;
            // 
            // checkBoxDWGFilePath
            // 
            this.checkBoxDWGFilePath.AutoSize = true;
            this.checkBoxDWGFilePath.Location = new System.Drawing.Point(371, 127);
            this.checkBoxDWGFilePath.Name = "checkBoxDWGFilePath";
            this.checkBoxDWGFilePath.Size = new System.Drawing.Size(109, 17);
            this.checkBoxDWGFilePath.TabIndex = 22;
            this.checkBoxDWGFilePath.Tag = "DwgFilePath";
            this.checkBoxDWGFilePath.Text = "Drawing File Path";
            this.checkBoxDWGFilePath.UseVisualStyleBackColor = true;
            // 
            // checkBoxCounty1
            // 
            this.checkBoxCounty1.AutoSize = true;
            this.checkBoxCounty1.Location = new System.Drawing.Point(206, 127);
            this.checkBoxCounty1.Name = "checkBoxCounty1";
            this.checkBoxCounty1.Size = new System.Drawing.Size(65, 17);
            this.checkBoxCounty1.TabIndex = 13;
            this.checkBoxCounty1.Tag = "County1";
            this.checkBoxCounty1.Text = "County1";
            this.checkBoxCounty1.UseVisualStyleBackColor = true;
            // 
            // checkBoxProjectDescription
            // 
            this.checkBoxProjectDescription.AutoSize = true;
            this.checkBoxProjectDescription.Location = new System.Drawing.Point(206, 259);
            this.checkBoxProjectDescription.Name = "checkBoxProjectDescription";
            this.checkBoxProjectDescription.Size = new System.Drawing.Size(115, 17);
            this.checkBoxProjectDescription.TabIndex = 17;
            this.checkBoxProjectDescription.Tag = "ProjectDescription";
            this.checkBoxProjectDescription.Text = "Project Description";
            this.checkBoxProjectDescription.UseVisualStyleBackColor = true;
            // 
            // checkBoxFPID3
            // 
            this.checkBoxFPID3.AutoSize = true;
            this.checkBoxFPID3.Location = new System.Drawing.Point(206, 94);
            this.checkBoxFPID3.Name = "checkBoxFPID3";
            this.checkBoxFPID3.Size = new System.Drawing.Size(56, 17);
            this.checkBoxFPID3.TabIndex = 12;
            this.checkBoxFPID3.Tag = "FPID3";
            this.checkBoxFPID3.Text = "FPID3";
            this.checkBoxFPID3.UseVisualStyleBackColor = true;
            // 
            // checkBoxFPID1
            // 
            this.checkBoxFPID1.AutoSize = true;
            this.checkBoxFPID1.Location = new System.Drawing.Point(206, 28);
            this.checkBoxFPID1.Name = "checkBoxFPID1";
            this.checkBoxFPID1.Size = new System.Drawing.Size(56, 17);
            this.checkBoxFPID1.TabIndex = 10;
            this.checkBoxFPID1.Tag = "FPID1";
            this.checkBoxFPID1.Text = "FPID1";
            this.checkBoxFPID1.UseVisualStyleBackColor = true;
            // 
            // checkBoxFPID2
            // 
            this.checkBoxFPID2.AutoSize = true;
            this.checkBoxFPID2.Location = new System.Drawing.Point(206, 61);
            this.checkBoxFPID2.Name = "checkBoxFPID2";
            this.checkBoxFPID2.Size = new System.Drawing.Size(56, 17);
            this.checkBoxFPID2.TabIndex = 11;
            this.checkBoxFPID2.Tag = "FPID2";
            this.checkBoxFPID2.Text = "FPID2";
            this.checkBoxFPID2.UseVisualStyleBackColor = true;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(12, 78);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(136, 13);
            this.label3.TabIndex = 0;
            this.label3.Text = "Sheets Column Display";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(12, 9);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(98, 13);
            this.label4.TabIndex = 0;
            this.label4.Text = "User Directories";
            // 
            // folderBrowserDialog1
            // 
            this.folderBrowserDialog1.Description = "Please select Default Project Root directory:";
            this.folderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer;
            this.folderBrowserDialog1.ShowNewFolderButton = false;
            // 
            // btnCancel
            // 
            this.btnCancel.Image = global::SheetSetOrganizer.Properties.Resources.cancel;
            this.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnCancel.Location = new System.Drawing.Point(632, 432);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(85, 25);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Image = global::SheetSetOrganizer.Properties.Resources.accept;
            this.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnApply.Location = new System.Drawing.Point(541, 432);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(85, 25);
            this.btnApply.TabIndex = 3;
            this.btnApply.Text = "Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // checkBoxObsolete
            // 
            this.checkBoxObsolete.AutoSize = true;
            this.checkBoxObsolete.Location = new System.Drawing.Point(35, 28);
            this.checkBoxObsolete.Name = "checkBoxObsolete";
            this.checkBoxObsolete.Size = new System.Drawing.Size(98, 17);
            this.checkBoxObsolete.TabIndex = 1;
            this.checkBoxObsolete.Tag = "MarkedAsObsolete";
            this.checkBoxObsolete.Text = "Show Obsolete";
            this.checkBoxObsolete.UseVisualStyleBackColor = true;
            // 
            // checkBoxLayoutName
            // 
            this.checkBoxLayoutName.AutoSize = true;
            this.checkBoxLayoutName.Location = new System.Drawing.Point(35, 193);
            this.checkBoxLayoutName.Name = "checkBoxLayoutName";
            this.checkBoxLayoutName.Size = new System.Drawing.Size(89, 17);
            this.checkBoxLayoutName.TabIndex = 6;
            this.checkBoxLayoutName.Tag = "SheetLayoutName";
            this.checkBoxLayoutName.Text = "Layout Name";
            this.checkBoxLayoutName.UseVisualStyleBackColor = true;
            // 
            // UserSettingsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(729, 472);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.groupBoxSheetColumnDisplay);
            this.Controls.Add(this.groupBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "UserSettingsForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "User Settings";
            this.Load += new System.EventHandler(this.UserSettingsForm_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBoxSheetColumnDisplay.ResumeLayout(false);
            this.groupBoxSheetColumnDisplay.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
