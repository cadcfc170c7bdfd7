using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    public partial class SingleEditForm : Form
    {

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SingleEditForm));
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            btnCancel = new Button();
            btnApply = new Button();
            eCSORevisionDataBindingSource = new BindingSource(components);
            lblObsolete = new Label();
            tabCustomProperties = new TabPage();
            dataGridViewCustomProperties = new DataGridView();
            tabEditSheet = new TabPage();
            groupBoxProjectInfo = new GroupBox();
            comboBoxCounties3 = new ComboBox();
            comboBoxCounties2 = new ComboBox();
            comboBoxCounties1 = new ComboBox();
            txtFPID1 = new TextBox();
            txtRoadNumber = new TextBox();
            lblRoadNumber = new Label();
            lblFPID1 = new Label();
            txtProjectDescription = new TextBox();
            lblProjectDesc = new Label();
            txtStructProjectName = new TextBox();
            lblStructProjectName = new Label();
            txtFPID2 = new TextBox();
            lblFPID2 = new Label();
            lblCounty3 = new Label();
            txtFPID3 = new TextBox();
            lblFPID3 = new Label();
            lblCounty1 = new Label();
            lblCounty2 = new Label();
            groupBoxSheetInfo = new GroupBox();
            comboBoxComponents = new ComboBox();
            txtSheetNumber = new TextBox();
            lblSheetNumber = new Label();
            txtDesignCheckedBy = new TextBox();
            lblDesignedBy = new Label();
            txtSheetName = new TextBox();
            lblDesignCheckedBy = new Label();
            txtDrawingCheckedBy = new TextBox();
            lblSheetName = new Label();
            txtDesignedBy = new TextBox();
            lblDrawingCheckedBy = new Label();
            lblDrawnBy = new Label();
            txtDrawnBy = new TextBox();
            lblSheetComponent = new Label();
            txtSheetTitle = new TextBox();
            lblSheetTitle = new Label();
            txtSheetDescription = new TextBox();
            lblSheetDescription = new Label();
            label2 = new Label();
            tabEditControlLayout = new TabControl();
            ((System.ComponentModel.ISupportInitialize)eCSORevisionDataBindingSource).BeginInit();
            tabCustomProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)dataGridViewCustomProperties).BeginInit();
            tabEditSheet.SuspendLayout();
            groupBoxProjectInfo.SuspendLayout();
            groupBoxSheetInfo.SuspendLayout();
            tabEditControlLayout.SuspendLayout();
            SuspendLayout();
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.Image = (Image)resources.GetObject("btnCancel.Image");
            btnCancel.ImageAlign = ContentAlignment.MiddleLeft;
            btnCancel.Location = new Point(430, 597);
            btnCancel.Margin = new Padding(0);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(93, 29);
            btnCancel.TabIndex = 3;
            btnCancel.Text = "&Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // btnApply
            // 
            btnApply.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnApply.Image = (Image)resources.GetObject("btnApply.Image");
            btnApply.ImageAlign = ContentAlignment.MiddleLeft;
            btnApply.Location = new Point(334, 597);
            btnApply.Margin = new Padding(4, 3, 4, 3);
            btnApply.Name = "btnApply";
            btnApply.Size = new Size(93, 29);
            btnApply.TabIndex = 2;
            btnApply.Text = "&Apply";
            btnApply.UseVisualStyleBackColor = true;
            btnApply.Click += btnApply_Click;
            // 
            // eCSORevisionDataBindingSource
            // 
            eCSORevisionDataBindingSource.DataSource = typeof(PELTELIN.CADD.Civil3D.Core.ECSO_RevisionData);
            // 
            // lblObsolete
            // 
            lblObsolete.AutoSize = true;
            lblObsolete.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblObsolete.ForeColor = Color.Red;
            lblObsolete.Location = new Point(330, 10);
            lblObsolete.Margin = new Padding(4, 0, 4, 0);
            lblObsolete.Name = "lblObsolete";
            lblObsolete.Size = new Size(0, 13);
            lblObsolete.TabIndex = 56;
            // 
            // tabCustomProperties
            // 
            tabCustomProperties.Controls.Add(dataGridViewCustomProperties);
            tabCustomProperties.Location = new Point(4, 22);
            tabCustomProperties.Margin = new Padding(4, 3, 4, 3);
            tabCustomProperties.Name = "tabCustomProperties";
            tabCustomProperties.Padding = new Padding(4, 3, 4, 3);
            tabCustomProperties.Size = new Size(498, 551);
            tabCustomProperties.TabIndex = 2;
            tabCustomProperties.Text = "Custom Properties";
            tabCustomProperties.UseVisualStyleBackColor = true;
            // 
            // dataGridViewCustomProperties
            // 
            dataGridViewCustomProperties.AllowUserToOrderColumns = true;
            dataGridViewCustomProperties.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            dataGridViewCustomProperties.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = SystemColors.Control;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
            dataGridViewCustomProperties.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            dataGridViewCustomProperties.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = SystemColors.Window;
            dataGridViewCellStyle2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle2.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
            dataGridViewCustomProperties.DefaultCellStyle = dataGridViewCellStyle2;
            dataGridViewCustomProperties.EditMode = DataGridViewEditMode.EditOnEnter;
            dataGridViewCustomProperties.Location = new Point(4, 3);
            dataGridViewCustomProperties.Margin = new Padding(4, 3, 4, 3);
            dataGridViewCustomProperties.MultiSelect = false;
            dataGridViewCustomProperties.Name = "dataGridViewCustomProperties";
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = SystemColors.Control;
            dataGridViewCellStyle3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            dataGridViewCellStyle3.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = DataGridViewTriState.True;
            dataGridViewCustomProperties.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            dataGridViewCustomProperties.SelectionMode = DataGridViewSelectionMode.CellSelect;
            dataGridViewCustomProperties.Size = new Size(491, 541);
            dataGridViewCustomProperties.StandardTab = true;
            dataGridViewCustomProperties.TabIndex = 1;
            // 
            // tabEditSheet
            // 
            tabEditSheet.Controls.Add(groupBoxProjectInfo);
            tabEditSheet.Controls.Add(groupBoxSheetInfo);
            tabEditSheet.Controls.Add(label2);
            tabEditSheet.Location = new Point(4, 22);
            tabEditSheet.Margin = new Padding(4, 3, 4, 3);
            tabEditSheet.Name = "tabEditSheet";
            tabEditSheet.Padding = new Padding(4, 3, 4, 3);
            tabEditSheet.Size = new Size(498, 551);
            tabEditSheet.TabIndex = 0;
            tabEditSheet.Text = "Sheet Edit";
            tabEditSheet.UseVisualStyleBackColor = true;
            // 
            // groupBoxProjectInfo
            // 
            groupBoxProjectInfo.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxProjectInfo.Controls.Add(comboBoxCounties3);
            groupBoxProjectInfo.Controls.Add(comboBoxCounties2);
            groupBoxProjectInfo.Controls.Add(comboBoxCounties1);
            groupBoxProjectInfo.Controls.Add(txtFPID1);
            groupBoxProjectInfo.Controls.Add(txtRoadNumber);
            groupBoxProjectInfo.Controls.Add(lblRoadNumber);
            groupBoxProjectInfo.Controls.Add(lblFPID1);
            groupBoxProjectInfo.Controls.Add(txtProjectDescription);
            groupBoxProjectInfo.Controls.Add(lblProjectDesc);
            groupBoxProjectInfo.Controls.Add(txtStructProjectName);
            groupBoxProjectInfo.Controls.Add(lblStructProjectName);
            groupBoxProjectInfo.Controls.Add(txtFPID2);
            groupBoxProjectInfo.Controls.Add(lblFPID2);
            groupBoxProjectInfo.Controls.Add(lblCounty3);
            groupBoxProjectInfo.Controls.Add(txtFPID3);
            groupBoxProjectInfo.Controls.Add(lblFPID3);
            groupBoxProjectInfo.Controls.Add(lblCounty1);
            groupBoxProjectInfo.Controls.Add(lblCounty2);
            groupBoxProjectInfo.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            groupBoxProjectInfo.Location = new Point(7, 7);
            groupBoxProjectInfo.Margin = new Padding(4, 3, 4, 3);
            groupBoxProjectInfo.Name = "groupBoxProjectInfo";
            groupBoxProjectInfo.Padding = new Padding(4, 3, 4, 3);
            groupBoxProjectInfo.Size = new Size(483, 250);
            groupBoxProjectInfo.TabIndex = 1;
            groupBoxProjectInfo.TabStop = false;
            groupBoxProjectInfo.Text = "Project Information";
            // 
            // comboBoxCounties3
            // 
            comboBoxCounties3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            comboBoxCounties3.AutoCompleteMode = AutoCompleteMode.Suggest;
            comboBoxCounties3.AutoCompleteSource = AutoCompleteSource.ListItems;
            comboBoxCounties3.FormattingEnabled = true;
            comboBoxCounties3.Location = new Point(324, 127);
            comboBoxCounties3.Margin = new Padding(4, 3, 4, 3);
            comboBoxCounties3.MaxDropDownItems = 20;
            comboBoxCounties3.Name = "comboBoxCounties3";
            comboBoxCounties3.Size = new Size(151, 21);
            comboBoxCounties3.TabIndex = 7;
            // 
            // comboBoxCounties2
            // 
            comboBoxCounties2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            comboBoxCounties2.AutoCompleteMode = AutoCompleteMode.Suggest;
            comboBoxCounties2.AutoCompleteSource = AutoCompleteSource.ListItems;
            comboBoxCounties2.FormattingEnabled = true;
            comboBoxCounties2.Location = new Point(166, 127);
            comboBoxCounties2.Margin = new Padding(4, 3, 4, 3);
            comboBoxCounties2.MaxDropDownItems = 20;
            comboBoxCounties2.Name = "comboBoxCounties2";
            comboBoxCounties2.Size = new Size(151, 21);
            comboBoxCounties2.TabIndex = 6;
            // 
            // comboBoxCounties1
            // 
            comboBoxCounties1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
            comboBoxCounties1.AutoCompleteMode = AutoCompleteMode.Suggest;
            comboBoxCounties1.AutoCompleteSource = AutoCompleteSource.ListItems;
            comboBoxCounties1.FormattingEnabled = true;
            comboBoxCounties1.Location = new Point(7, 127);
            comboBoxCounties1.Margin = new Padding(4, 3, 4, 3);
            comboBoxCounties1.MaxDropDownItems = 20;
            comboBoxCounties1.Name = "comboBoxCounties1";
            comboBoxCounties1.Size = new Size(151, 21);
            comboBoxCounties1.TabIndex = 5;
            // 
            // txtFPID1
            // 
            txtFPID1.Location = new Point(7, 82);
            txtFPID1.Margin = new Padding(4, 3, 4, 3);
            txtFPID1.Name = "txtFPID1";
            txtFPID1.Size = new Size(151, 20);
            txtFPID1.TabIndex = 2;
            // 
            // txtRoadNumber
            // 
            txtRoadNumber.Location = new Point(7, 173);
            txtRoadNumber.Margin = new Padding(4, 3, 4, 3);
            txtRoadNumber.MaxLength = 7;
            txtRoadNumber.Name = "txtRoadNumber";
            txtRoadNumber.Size = new Size(53, 20);
            txtRoadNumber.TabIndex = 8;
            // 
            // lblRoadNumber
            // 
            lblRoadNumber.AutoSize = true;
            lblRoadNumber.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblRoadNumber.Location = new Point(4, 155);
            lblRoadNumber.Margin = new Padding(4, 0, 4, 0);
            lblRoadNumber.Name = "lblRoadNumber";
            lblRoadNumber.Size = new Size(49, 13);
            lblRoadNumber.TabIndex = 48;
            lblRoadNumber.Text = "Road #";
            // 
            // lblFPID1
            // 
            lblFPID1.AutoSize = true;
            lblFPID1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblFPID1.Location = new Point(4, 63);
            lblFPID1.Margin = new Padding(4, 0, 4, 0);
            lblFPID1.Name = "lblFPID1";
            lblFPID1.Size = new Size(130, 13);
            lblFPID1.TabIndex = 38;
            lblFPID1.Text = "Financial Project ID 1";
            // 
            // txtProjectDescription
            // 
            txtProjectDescription.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtProjectDescription.Location = new Point(7, 37);
            txtProjectDescription.Margin = new Padding(4, 3, 4, 3);
            txtProjectDescription.Name = "txtProjectDescription";
            txtProjectDescription.Size = new Size(467, 20);
            txtProjectDescription.TabIndex = 1;
            // 
            // lblProjectDesc
            // 
            lblProjectDesc.AutoSize = true;
            lblProjectDesc.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblProjectDesc.Location = new Point(4, 18);
            lblProjectDesc.Margin = new Padding(4, 0, 4, 0);
            lblProjectDesc.Name = "lblProjectDesc";
            lblProjectDesc.Size = new Size(115, 13);
            lblProjectDesc.TabIndex = 59;
            lblProjectDesc.Text = "Project Description";
            // 
            // txtStructProjectName
            // 
            txtStructProjectName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtStructProjectName.Location = new Point(7, 218);
            txtStructProjectName.Margin = new Padding(4, 3, 4, 3);
            txtStructProjectName.Name = "txtStructProjectName";
            txtStructProjectName.Size = new Size(467, 20);
            txtStructProjectName.TabIndex = 9;
            // 
            // lblStructProjectName
            // 
            lblStructProjectName.AutoSize = true;
            lblStructProjectName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblStructProjectName.Location = new Point(4, 200);
            lblStructProjectName.Margin = new Padding(4, 0, 4, 0);
            lblStructProjectName.Name = "lblStructProjectName";
            lblStructProjectName.Size = new Size(121, 13);
            lblStructProjectName.TabIndex = 71;
            lblStructProjectName.Text = "Struct Project Name";
            // 
            // txtFPID2
            // 
            txtFPID2.Location = new Point(166, 82);
            txtFPID2.Margin = new Padding(4, 3, 4, 3);
            txtFPID2.Name = "txtFPID2";
            txtFPID2.Size = new Size(151, 20);
            txtFPID2.TabIndex = 3;
            // 
            // lblFPID2
            // 
            lblFPID2.AutoSize = true;
            lblFPID2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblFPID2.Location = new Point(162, 63);
            lblFPID2.Margin = new Padding(4, 0, 4, 0);
            lblFPID2.Name = "lblFPID2";
            lblFPID2.Size = new Size(130, 13);
            lblFPID2.TabIndex = 46;
            lblFPID2.Text = "Financial Project ID 2";
            // 
            // lblCounty3
            // 
            lblCounty3.AutoSize = true;
            lblCounty3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblCounty3.Location = new Point(321, 108);
            lblCounty3.Margin = new Padding(4, 0, 4, 0);
            lblCounty3.Name = "lblCounty3";
            lblCounty3.Size = new Size(57, 13);
            lblCounty3.TabIndex = 52;
            lblCounty3.Text = "County 3";
            // 
            // txtFPID3
            // 
            txtFPID3.Location = new Point(324, 82);
            txtFPID3.Margin = new Padding(4, 3, 4, 3);
            txtFPID3.Name = "txtFPID3";
            txtFPID3.Size = new Size(151, 20);
            txtFPID3.TabIndex = 4;
            // 
            // lblFPID3
            // 
            lblFPID3.AutoSize = true;
            lblFPID3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblFPID3.Location = new Point(321, 63);
            lblFPID3.Margin = new Padding(4, 0, 4, 0);
            lblFPID3.Name = "lblFPID3";
            lblFPID3.Size = new Size(130, 13);
            lblFPID3.TabIndex = 65;
            lblFPID3.Text = "Financial Project ID 3";
            // 
            // lblCounty1
            // 
            lblCounty1.AutoSize = true;
            lblCounty1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblCounty1.Location = new Point(4, 108);
            lblCounty1.Margin = new Padding(4, 0, 4, 0);
            lblCounty1.Name = "lblCounty1";
            lblCounty1.Size = new Size(57, 13);
            lblCounty1.TabIndex = 44;
            lblCounty1.Text = "County 1";
            // 
            // lblCounty2
            // 
            lblCounty2.AutoSize = true;
            lblCounty2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblCounty2.Location = new Point(162, 108);
            lblCounty2.Margin = new Padding(4, 0, 4, 0);
            lblCounty2.Name = "lblCounty2";
            lblCounty2.Size = new Size(57, 13);
            lblCounty2.TabIndex = 42;
            lblCounty2.Text = "County 2";
            // 
            // groupBoxSheetInfo
            // 
            groupBoxSheetInfo.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            groupBoxSheetInfo.Controls.Add(comboBoxComponents);
            groupBoxSheetInfo.Controls.Add(txtSheetNumber);
            groupBoxSheetInfo.Controls.Add(lblSheetNumber);
            groupBoxSheetInfo.Controls.Add(txtDesignCheckedBy);
            groupBoxSheetInfo.Controls.Add(lblDesignedBy);
            groupBoxSheetInfo.Controls.Add(txtSheetName);
            groupBoxSheetInfo.Controls.Add(lblDesignCheckedBy);
            groupBoxSheetInfo.Controls.Add(txtDrawingCheckedBy);
            groupBoxSheetInfo.Controls.Add(lblSheetName);
            groupBoxSheetInfo.Controls.Add(txtDesignedBy);
            groupBoxSheetInfo.Controls.Add(lblDrawingCheckedBy);
            groupBoxSheetInfo.Controls.Add(lblDrawnBy);
            groupBoxSheetInfo.Controls.Add(txtDrawnBy);
            groupBoxSheetInfo.Controls.Add(lblSheetComponent);
            groupBoxSheetInfo.Controls.Add(txtSheetTitle);
            groupBoxSheetInfo.Controls.Add(lblSheetTitle);
            groupBoxSheetInfo.Controls.Add(txtSheetDescription);
            groupBoxSheetInfo.Controls.Add(lblSheetDescription);
            groupBoxSheetInfo.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            groupBoxSheetInfo.Location = new Point(7, 264);
            groupBoxSheetInfo.Margin = new Padding(4, 3, 4, 3);
            groupBoxSheetInfo.Name = "groupBoxSheetInfo";
            groupBoxSheetInfo.Padding = new Padding(4, 3, 4, 3);
            groupBoxSheetInfo.Size = new Size(483, 272);
            groupBoxSheetInfo.TabIndex = 2;
            groupBoxSheetInfo.TabStop = false;
            groupBoxSheetInfo.Text = "Sheet Information";
            // 
            // comboBoxComponents
            // 
            comboBoxComponents.FormattingEnabled = true;
            comboBoxComponents.ItemHeight = 13;
            comboBoxComponents.Location = new Point(7, 81);
            comboBoxComponents.Margin = new Padding(4, 3, 4, 3);
            comboBoxComponents.Name = "comboBoxComponents";
            comboBoxComponents.Size = new Size(338, 21);
            comboBoxComponents.TabIndex = 4;
            // 
            // txtSheetNumber
            // 
            txtSheetNumber.Location = new Point(7, 37);
            txtSheetNumber.Margin = new Padding(4, 3, 4, 3);
            txtSheetNumber.MaxLength = 7;
            txtSheetNumber.Name = "txtSheetNumber";
            txtSheetNumber.Size = new Size(58, 20);
            txtSheetNumber.TabIndex = 1;
            txtSheetNumber.TextChanged += txtSheetNumber_TextChanged;
            // 
            // lblSheetNumber
            // 
            lblSheetNumber.AutoSize = true;
            lblSheetNumber.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblSheetNumber.Location = new Point(4, 18);
            lblSheetNumber.Margin = new Padding(4, 0, 4, 0);
            lblSheetNumber.Name = "lblSheetNumber";
            lblSheetNumber.Size = new Size(52, 13);
            lblSheetNumber.TabIndex = 37;
            lblSheetNumber.Text = "Sheet #";
            // 
            // txtDesignCheckedBy
            // 
            txtDesignCheckedBy.Location = new Point(126, 172);
            txtDesignCheckedBy.Margin = new Padding(4, 3, 4, 3);
            txtDesignCheckedBy.Name = "txtDesignCheckedBy";
            txtDesignCheckedBy.Size = new Size(111, 20);
            txtDesignCheckedBy.TabIndex = 8;
            // 
            // lblDesignedBy
            // 
            lblDesignedBy.AutoSize = true;
            lblDesignedBy.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblDesignedBy.Location = new Point(4, 153);
            lblDesignedBy.Margin = new Padding(4, 0, 4, 0);
            lblDesignedBy.Name = "lblDesignedBy";
            lblDesignedBy.Size = new Size(78, 13);
            lblDesignedBy.TabIndex = 69;
            lblDesignedBy.Text = "Designed By";
            // 
            // txtSheetName
            // 
            txtSheetName.Enabled = false;
            txtSheetName.Location = new Point(246, 37);
            txtSheetName.Margin = new Padding(4, 3, 4, 3);
            txtSheetName.Name = "txtSheetName";
            txtSheetName.ReadOnly = true;
            txtSheetName.Size = new Size(230, 20);
            txtSheetName.TabIndex = 3;
            txtSheetName.TabStop = false;
            // 
            // lblDesignCheckedBy
            // 
            lblDesignCheckedBy.AutoSize = true;
            lblDesignCheckedBy.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblDesignCheckedBy.Location = new Point(122, 153);
            lblDesignCheckedBy.Margin = new Padding(4, 0, 4, 0);
            lblDesignCheckedBy.Name = "lblDesignCheckedBy";
            lblDesignCheckedBy.Size = new Size(75, 13);
            lblDesignCheckedBy.TabIndex = 68;
            lblDesignCheckedBy.Text = "Checked By";
            // 
            // txtDrawingCheckedBy
            // 
            txtDrawingCheckedBy.Location = new Point(364, 172);
            txtDrawingCheckedBy.Margin = new Padding(4, 3, 4, 3);
            txtDrawingCheckedBy.Name = "txtDrawingCheckedBy";
            txtDrawingCheckedBy.Size = new Size(111, 20);
            txtDrawingCheckedBy.TabIndex = 10;
            // 
            // lblSheetName
            // 
            lblSheetName.AutoSize = true;
            lblSheetName.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblSheetName.Location = new Point(241, 18);
            lblSheetName.Margin = new Padding(4, 0, 4, 0);
            lblSheetName.Name = "lblSheetName";
            lblSheetName.Size = new Size(76, 13);
            lblSheetName.TabIndex = 47;
            lblSheetName.Text = "Sheet Name";
            // 
            // txtDesignedBy
            // 
            txtDesignedBy.Location = new Point(7, 172);
            txtDesignedBy.Margin = new Padding(4, 3, 4, 3);
            txtDesignedBy.Name = "txtDesignedBy";
            txtDesignedBy.Size = new Size(111, 20);
            txtDesignedBy.TabIndex = 7;
            // 
            // lblDrawingCheckedBy
            // 
            lblDrawingCheckedBy.AutoSize = true;
            lblDrawingCheckedBy.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblDrawingCheckedBy.Location = new Point(360, 153);
            lblDrawingCheckedBy.Margin = new Padding(4, 0, 4, 0);
            lblDrawingCheckedBy.Name = "lblDrawingCheckedBy";
            lblDrawingCheckedBy.Size = new Size(75, 13);
            lblDrawingCheckedBy.TabIndex = 78;
            lblDrawingCheckedBy.Text = "Checked By";
            // 
            // lblDrawnBy
            // 
            lblDrawnBy.AutoSize = true;
            lblDrawnBy.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblDrawnBy.Location = new Point(241, 153);
            lblDrawnBy.Margin = new Padding(4, 0, 4, 0);
            lblDrawnBy.Name = "lblDrawnBy";
            lblDrawnBy.Size = new Size(61, 13);
            lblDrawnBy.TabIndex = 70;
            lblDrawnBy.Text = "Drawn By";
            // 
            // txtDrawnBy
            // 
            txtDrawnBy.Location = new Point(245, 172);
            txtDrawnBy.Margin = new Padding(4, 3, 4, 3);
            txtDrawnBy.Name = "txtDrawnBy";
            txtDrawnBy.Size = new Size(111, 20);
            txtDrawnBy.TabIndex = 9;
            // 
            // lblSheetComponent
            // 
            lblSheetComponent.AutoSize = true;
            lblSheetComponent.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblSheetComponent.Location = new Point(4, 63);
            lblSheetComponent.Margin = new Padding(4, 0, 4, 0);
            lblSheetComponent.Name = "lblSheetComponent";
            lblSheetComponent.Size = new Size(106, 13);
            lblSheetComponent.TabIndex = 56;
            lblSheetComponent.Text = "Component Name";
            // 
            // txtSheetTitle
            // 
            txtSheetTitle.Location = new Point(72, 37);
            txtSheetTitle.Margin = new Padding(4, 3, 4, 3);
            txtSheetTitle.Name = "txtSheetTitle";
            txtSheetTitle.Size = new Size(165, 20);
            txtSheetTitle.TabIndex = 2;
            txtSheetTitle.TextChanged += txtSheetTitle_TextChanged;
            txtSheetTitle.KeyPress += txtSheetTitle_KeyPress;
            // 
            // lblSheetTitle
            // 
            lblSheetTitle.AutoSize = true;
            lblSheetTitle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblSheetTitle.Location = new Point(69, 18);
            lblSheetTitle.Margin = new Padding(4, 0, 4, 0);
            lblSheetTitle.Name = "lblSheetTitle";
            lblSheetTitle.Size = new Size(69, 13);
            lblSheetTitle.TabIndex = 62;
            lblSheetTitle.Text = "Sheet Title";
            // 
            // txtSheetDescription
            // 
            txtSheetDescription.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtSheetDescription.Location = new Point(7, 127);
            txtSheetDescription.Margin = new Padding(4, 3, 4, 3);
            txtSheetDescription.Name = "txtSheetDescription";
            txtSheetDescription.Size = new Size(467, 20);
            txtSheetDescription.TabIndex = 6;
            // 
            // lblSheetDescription
            // 
            lblSheetDescription.AutoSize = true;
            lblSheetDescription.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lblSheetDescription.Location = new Point(4, 108);
            lblSheetDescription.Margin = new Padding(4, 0, 4, 0);
            lblSheetDescription.Name = "lblSheetDescription";
            lblSheetDescription.Size = new Size(108, 13);
            lblSheetDescription.TabIndex = 40;
            lblSheetDescription.Text = "Sheet Description";
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(7, 313);
            label2.Margin = new Padding(4, 0, 4, 0);
            label2.Name = "label2";
            label2.Size = new Size(0, 13);
            label2.TabIndex = 54;
            // 
            // tabEditControlLayout
            // 
            tabEditControlLayout.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            tabEditControlLayout.Controls.Add(tabEditSheet);
            tabEditControlLayout.Controls.Add(tabCustomProperties);
            tabEditControlLayout.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 0);
            tabEditControlLayout.Location = new Point(14, 14);
            tabEditControlLayout.Margin = new Padding(4, 3, 4, 3);
            tabEditControlLayout.Name = "tabEditControlLayout";
            tabEditControlLayout.SelectedIndex = 0;
            tabEditControlLayout.Size = new Size(506, 577);
            tabEditControlLayout.TabIndex = 1;
            tabEditControlLayout.Selecting += tabEditControlLayout_Selecting;
            // 
            // SingleEditForm
            // 
            AutoScaleDimensions = new SizeF(7F, 15F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(534, 636);
            Controls.Add(lblObsolete);
            Controls.Add(tabEditControlLayout);
            Controls.Add(btnCancel);
            Controls.Add(btnApply);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = (Icon)resources.GetObject("$this.Icon");
            Margin = new Padding(4, 3, 4, 3);
            MaximizeBox = false;
            Name = "SingleEditForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Single Sheet Edit";
            Load += SingleEditForm_Load;
            ((System.ComponentModel.ISupportInitialize)eCSORevisionDataBindingSource).EndInit();
            tabCustomProperties.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)dataGridViewCustomProperties).EndInit();
            tabEditSheet.ResumeLayout(false);
            tabEditSheet.PerformLayout();
            groupBoxProjectInfo.ResumeLayout(false);
            groupBoxProjectInfo.PerformLayout();
            groupBoxSheetInfo.ResumeLayout(false);
            groupBoxSheetInfo.PerformLayout();
            tabEditControlLayout.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
        private Button btnCancel;
        private Button btnApply;
        private BindingSource eCSORevisionDataBindingSource;
        private Label lblObsolete;
        private TabPage tabCustomProperties;
        private DataGridView dataGridViewCustomProperties;
        private TabPage tabEditSheet;
        private GroupBox groupBoxProjectInfo;
        private ComboBox comboBoxCounties3;
        private ComboBox comboBoxCounties2;
        private ComboBox comboBoxCounties1;
        private TextBox txtFPID1;
        private TextBox txtRoadNumber;
        private Label lblRoadNumber;
        private Label lblFPID1;
        private TextBox txtProjectDescription;
        private Label lblProjectDesc;
        private TextBox txtStructProjectName;
        private Label lblStructProjectName;
        private TextBox txtFPID2;
        private Label lblFPID2;
        private Label lblCounty3;
        private TextBox txtFPID3;
        private Label lblFPID3;
        private Label lblCounty1;
        private Label lblCounty2;
        private GroupBox groupBoxSheetInfo;
        private ComboBox comboBoxComponents;
        private TextBox txtSheetNumber;
        private Label lblSheetNumber;
        private TextBox txtDesignCheckedBy;
        private Label lblDesignedBy;
        private TextBox txtSheetName;
        private Label lblDesignCheckedBy;
        private TextBox txtDrawingCheckedBy;
        private Label lblSheetName;
        private TextBox txtDesignedBy;
        private Label lblDrawingCheckedBy;
        private Label lblDrawnBy;
        private TextBox txtDrawnBy;
        private Label lblSheetComponent;
        private TextBox txtSheetTitle;
        private Label lblSheetTitle;
        private TextBox txtSheetDescription;
        private Label lblSheetDescription;
        private Label label2;
        private TabControl tabEditControlLayout;
    }
}
