/*
 * User control that gathers which reference attachments to process and what to change on them,
 * spread over three tabs: criteria, property changes and level lists. Each checkbox unlocks its
 * paired text box, or the combo box for true scale. Unchecking it clears that box and locks it
 * again, so an empty, read-only box means the field is not in use. Choosing "process all" disables
 * the criteria panel and unchecks its search boxes, and their own handlers then clear the text.
 * Other code reads the public checkbox, text box and combo fields directly, while the two radio
 * buttons stay private to this control.
 */
namespace APP.Dialogs.RefTools.FileOperations
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// User control to set the criteria and modifications for reference attachments
    /// </summary>
    public class ModifyReference : UserControl
    {
        /// <summary>
        /// Shares tab page one with radProcessAll, so selecting it unchecks that button; it has no
        /// handler of its own and relies on radProcessAll's CheckedChanged.
        /// </summary>
        private RadioButton radProcessSpecified;
        private RadioButton radProcessAll;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// InitializeComponent never assigns this container, so it stays null unless something else
        /// fills it; Dispose checks for null before disposing it.
        /// </summary>
        private System.ComponentModel.Container components = null;
        public System.Windows.Forms.CheckBox chkModifyModel;
        public System.Windows.Forms.CheckBox chkModifyFileName;
        public System.Windows.Forms.CheckBox chkModifyDescription;
        public System.Windows.Forms.CheckBox chkModifyLogical;
        public System.Windows.Forms.TextBox txtModifyModel;
        public System.Windows.Forms.TextBox txtModifyFileName;
        public System.Windows.Forms.TextBox txtModifyDescription;
        public System.Windows.Forms.TextBox txtModifyLogical;

        public System.Windows.Forms.CheckBox chkSearchModel;
        public System.Windows.Forms.CheckBox chkSearchFileName;
        public System.Windows.Forms.CheckBox chkSearchDescription;
        public System.Windows.Forms.CheckBox chkSearchLogical;
        public System.Windows.Forms.TextBox txtSearchModel;
        public System.Windows.Forms.TextBox txtSearchFileName;
        public System.Windows.Forms.TextBox txtSearchDescription;
        public System.Windows.Forms.TextBox txtSearchLogical;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        /// <summary>
        /// The level lists are multiline and have no enabling checkbox, so they are always editable
        /// and this control never clears them.
        /// </summary>
        public System.Windows.Forms.TextBox txtLevelsOff;
        public System.Windows.Forms.TextBox txtLevelsOn;
        public System.Windows.Forms.CheckBox chkRemovePath;
        public System.Windows.Forms.CheckBox chkModifyTrueScale;
        /// <summary>
        /// Holds the items "True" and "False" at indexes 0 and 1; its SelectedIndex is -1 while
        /// chkModifyTrueScale is unchecked.
        /// </summary>
        public System.Windows.Forms.ComboBox cboModifyTrueScale;

        /// <summary>
        /// Default Constructor
        /// </summary>
        public ModifyReference()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Runs on both the disposing and finalizer paths, so the base control always releases
            // its own handle.
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.chkRemovePath = new System.Windows.Forms.CheckBox();
            this.chkModifyTrueScale = new System.Windows.Forms.CheckBox();
            this.chkModifyModel = new System.Windows.Forms.CheckBox();
            this.chkModifyFileName = new System.Windows.Forms.CheckBox();
            this.chkModifyDescription = new System.Windows.Forms.CheckBox();
            this.chkModifyLogical = new System.Windows.Forms.CheckBox();
            this.txtModifyModel = new System.Windows.Forms.TextBox();
            this.txtModifyFileName = new System.Windows.Forms.TextBox();
            this.txtModifyDescription = new System.Windows.Forms.TextBox();
            this.txtModifyLogical = new System.Windows.Forms.TextBox();
            this.cboModifyTrueScale = new System.Windows.Forms.ComboBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.chkSearchModel = new System.Windows.Forms.CheckBox();
            this.chkSearchFileName = new System.Windows.Forms.CheckBox();
            this.chkSearchDescription = new System.Windows.Forms.CheckBox();
            this.chkSearchLogical = new System.Windows.Forms.CheckBox();
            this.txtSearchModel = new System.Windows.Forms.TextBox();
            this.txtSearchFileName = new System.Windows.Forms.TextBox();
            this.txtSearchDescription = new System.Windows.Forms.TextBox();
            this.txtSearchLogical = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.radProcessSpecified = new System.Windows.Forms.RadioButton();
            this.radProcessAll = new System.Windows.Forms.RadioButton();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.panel3 = new System.Windows.Forms.Panel();
            this.txtLevelsOff = new System.Windows.Forms.TextBox();
            this.txtLevelsOn = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.PaleGoldenrod;
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(432, 20);
            this.label1.TabIndex = 10;
            this.label1.Text = "Modify Attachment Properties";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel1.Controls.Add(this.chkRemovePath);
            this.panel1.Controls.Add(this.chkModifyTrueScale);
            this.panel1.Controls.Add(this.chkModifyModel);
            this.panel1.Controls.Add(this.chkModifyFileName);
            this.panel1.Controls.Add(this.chkModifyDescription);
            this.panel1.Controls.Add(this.chkModifyLogical);
            this.panel1.Controls.Add(this.txtModifyModel);
            this.panel1.Controls.Add(this.txtModifyFileName);
            this.panel1.Controls.Add(this.txtModifyDescription);
            this.panel1.Controls.Add(this.txtModifyLogical);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.cboModifyTrueScale);
            this.panel1.Location = new System.Drawing.Point(4, 8);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(436, 232);
            this.panel1.TabIndex = 11;
            // 
            // chkRemovePath
            // 
            this.chkRemovePath.Location = new System.Drawing.Point(16, 188);
            this.chkRemovePath.Name = "chkRemovePath";
            this.chkRemovePath.Size = new System.Drawing.Size(184, 16);
            this.chkRemovePath.TabIndex = 17;
            this.chkRemovePath.Text = "Remove Saved Full Path";
            // 
            // chkModifyTrueScale
            // 
            this.chkModifyTrueScale.Location = new System.Drawing.Point(16, 148);
            this.chkModifyTrueScale.Name = "chkModifyTrueScale";
            this.chkModifyTrueScale.Size = new System.Drawing.Size(92, 16);
            this.chkModifyTrueScale.TabIndex = 16;
            this.chkModifyTrueScale.Text = "True Scale";
            this.chkModifyTrueScale.CheckedChanged += new System.EventHandler(this.chkModifyTrueScale_CheckedChanged);
            // 
            // chkModifyModel
            // 
            this.chkModifyModel.Location = new System.Drawing.Point(16, 124);
            this.chkModifyModel.Name = "chkModifyModel";
            this.chkModifyModel.Size = new System.Drawing.Size(92, 16);
            this.chkModifyModel.TabIndex = 14;
            this.chkModifyModel.Text = "Model Name";
            this.chkModifyModel.CheckedChanged += new System.EventHandler(this.chkModifyModel_CheckedChanged);
            // 
            // chkModifyFileName
            // 
            this.chkModifyFileName.Location = new System.Drawing.Point(16, 100);
            this.chkModifyFileName.Name = "chkModifyFileName";
            this.chkModifyFileName.Size = new System.Drawing.Size(92, 16);
            this.chkModifyFileName.TabIndex = 12;
            this.chkModifyFileName.Text = "File Name";
            this.chkModifyFileName.CheckedChanged += new System.EventHandler(this.chkModifyFileName_CheckedChanged);
            // 
            // chkModifyDescription
            // 
            this.chkModifyDescription.Location = new System.Drawing.Point(16, 76);
            this.chkModifyDescription.Name = "chkModifyDescription";
            this.chkModifyDescription.Size = new System.Drawing.Size(92, 16);
            this.chkModifyDescription.TabIndex = 10;
            this.chkModifyDescription.Text = "Description";
            this.chkModifyDescription.CheckedChanged += new System.EventHandler(this.chkModifyDescription_CheckedChanged);
            // 
            // chkModifyLogical
            // 
            this.chkModifyLogical.Location = new System.Drawing.Point(16, 52);
            this.chkModifyLogical.Name = "chkModifyLogical";
            this.chkModifyLogical.Size = new System.Drawing.Size(92, 16);
            this.chkModifyLogical.TabIndex = 8;
            this.chkModifyLogical.Text = "Logical Name";
            this.chkModifyLogical.CheckedChanged += new System.EventHandler(this.chkModifyLogical_CheckedChanged);
            // 
            // txtModifyModel
            // 
            this.txtModifyModel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtModifyModel.Location = new System.Drawing.Point(128, 120);
            this.txtModifyModel.Name = "txtModifyModel";
            this.txtModifyModel.ReadOnly = true;
            this.txtModifyModel.Size = new System.Drawing.Size(292, 20);
            this.txtModifyModel.TabIndex = 15;
            this.txtModifyModel.Text = "";
            // 
            // txtModifyFileName
            // 
            this.txtModifyFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtModifyFileName.Location = new System.Drawing.Point(128, 96);
            this.txtModifyFileName.Name = "txtModifyFileName";
            this.txtModifyFileName.ReadOnly = true;
            this.txtModifyFileName.Size = new System.Drawing.Size(292, 20);
            this.txtModifyFileName.TabIndex = 13;
            this.txtModifyFileName.Text = "";
            // 
            // txtModifyDescription
            // 
            this.txtModifyDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtModifyDescription.Location = new System.Drawing.Point(128, 72);
            this.txtModifyDescription.Name = "txtModifyDescription";
            this.txtModifyDescription.ReadOnly = true;
            this.txtModifyDescription.Size = new System.Drawing.Size(292, 20);
            this.txtModifyDescription.TabIndex = 11;
            this.txtModifyDescription.Text = "";
            // 
            // txtModifyLogical
            // 
            this.txtModifyLogical.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtModifyLogical.Location = new System.Drawing.Point(128, 48);
            this.txtModifyLogical.Name = "txtModifyLogical";
            this.txtModifyLogical.ReadOnly = true;
            this.txtModifyLogical.Size = new System.Drawing.Size(292, 20);
            this.txtModifyLogical.TabIndex = 9;
            this.txtModifyLogical.Text = "";
            // 
            // cboModifyTrueScale
            // 
            this.cboModifyTrueScale.BackColor = System.Drawing.SystemColors.Control;
            this.cboModifyTrueScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboModifyTrueScale.Enabled = false;
            this.cboModifyTrueScale.Items.AddRange(new object[] {
                "True",
                "False"});
            this.cboModifyTrueScale.Location = new System.Drawing.Point(128, 144);
            this.cboModifyTrueScale.Name = "cboModifyTrueScale";
            this.cboModifyTrueScale.Size = new System.Drawing.Size(76, 21);
            this.cboModifyTrueScale.TabIndex = 12;
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel2.Controls.Add(this.chkSearchModel);
            this.panel2.Controls.Add(this.chkSearchFileName);
            this.panel2.Controls.Add(this.chkSearchDescription);
            this.panel2.Controls.Add(this.chkSearchLogical);
            this.panel2.Controls.Add(this.txtSearchModel);
            this.panel2.Controls.Add(this.txtSearchFileName);
            this.panel2.Controls.Add(this.txtSearchDescription);
            this.panel2.Controls.Add(this.txtSearchLogical);
            this.panel2.Controls.Add(this.label2);
            this.panel2.Enabled = false;
            this.panel2.Location = new System.Drawing.Point(4, 76);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(436, 164);
            this.panel2.TabIndex = 12;
            // 
            // chkSearchModel
            // 
            this.chkSearchModel.Location = new System.Drawing.Point(16, 120);
            this.chkSearchModel.Name = "chkSearchModel";
            this.chkSearchModel.Size = new System.Drawing.Size(92, 16);
            this.chkSearchModel.TabIndex = 6;
            this.chkSearchModel.Text = "Model Name";
            this.chkSearchModel.CheckedChanged += new System.EventHandler(this.chkSearchModel_CheckedChanged);
            // 
            // chkSearchFileName
            // 
            this.chkSearchFileName.Location = new System.Drawing.Point(16, 96);
            this.chkSearchFileName.Name = "chkSearchFileName";
            this.chkSearchFileName.Size = new System.Drawing.Size(84, 16);
            this.chkSearchFileName.TabIndex = 4;
            this.chkSearchFileName.Text = "File Name";
            this.chkSearchFileName.CheckedChanged += new System.EventHandler(this.chkSearchFileName_CheckedChanged);
            // 
            // chkSearchDescription
            // 
            this.chkSearchDescription.Location = new System.Drawing.Point(16, 72);
            this.chkSearchDescription.Name = "chkSearchDescription";
            this.chkSearchDescription.Size = new System.Drawing.Size(84, 16);
            this.chkSearchDescription.TabIndex = 2;
            this.chkSearchDescription.Text = "Description";
            this.chkSearchDescription.CheckedChanged += new System.EventHandler(this.chkSearchDescription_CheckedChanged);
            // 
            // chkSearchLogical
            // 
            this.chkSearchLogical.Location = new System.Drawing.Point(16, 48);
            this.chkSearchLogical.Name = "chkSearchLogical";
            this.chkSearchLogical.Size = new System.Drawing.Size(92, 16);
            this.chkSearchLogical.TabIndex = 0;
            this.chkSearchLogical.Text = "Logical Name";
            this.chkSearchLogical.CheckedChanged += new System.EventHandler(this.chkSearchLogical_CheckedChanged);
            // 
            // txtSearchModel
            // 
            this.txtSearchModel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSearchModel.Location = new System.Drawing.Point(128, 116);
            this.txtSearchModel.Name = "txtSearchModel";
            this.txtSearchModel.ReadOnly = true;
            this.txtSearchModel.Size = new System.Drawing.Size(292, 20);
            this.txtSearchModel.TabIndex = 7;
            this.txtSearchModel.Text = "";
            // 
            // txtSearchFileName
            // 
            this.txtSearchFileName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSearchFileName.Location = new System.Drawing.Point(128, 92);
            this.txtSearchFileName.Name = "txtSearchFileName";
            this.txtSearchFileName.ReadOnly = true;
            this.txtSearchFileName.Size = new System.Drawing.Size(292, 20);
            this.txtSearchFileName.TabIndex = 5;
            this.txtSearchFileName.Text = "";
            // 
            // txtSearchDescription
            // 
            this.txtSearchDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSearchDescription.Location = new System.Drawing.Point(128, 68);
            this.txtSearchDescription.Name = "txtSearchDescription";
            this.txtSearchDescription.ReadOnly = true;
            this.txtSearchDescription.Size = new System.Drawing.Size(292, 20);
            this.txtSearchDescription.TabIndex = 3;
            this.txtSearchDescription.Text = "";
            // 
            // txtSearchLogical
            // 
            this.txtSearchLogical.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSearchLogical.Location = new System.Drawing.Point(128, 44);
            this.txtSearchLogical.Name = "txtSearchLogical";
            this.txtSearchLogical.ReadOnly = true;
            this.txtSearchLogical.Size = new System.Drawing.Size(292, 20);
            this.txtSearchLogical.TabIndex = 1;
            this.txtSearchLogical.Text = "";
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.Tan;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(432, 20);
            this.label2.TabIndex = 10;
            this.label2.Text = "Attachment Criteria";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(4, 4);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(452, 268);
            this.tabControl1.TabIndex = 13;
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.radProcessSpecified);
            this.tabPage1.Controls.Add(this.radProcessAll);
            this.tabPage1.Controls.Add(this.panel2);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(444, 242);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = " Criteria  ";
            // 
            // radProcessSpecified
            // 
            this.radProcessSpecified.Location = new System.Drawing.Point(16, 44);
            this.radProcessSpecified.Name = "radProcessSpecified";
            this.radProcessSpecified.Size = new System.Drawing.Size(264, 24);
            this.radProcessSpecified.TabIndex = 14;
            this.radProcessSpecified.Text = "Process Specified Reference Files";
            // 
            // radProcessAll
            // 
            this.radProcessAll.Checked = true;
            this.radProcessAll.Location = new System.Drawing.Point(16, 20);
            this.radProcessAll.Name = "radProcessAll";
            this.radProcessAll.Size = new System.Drawing.Size(176, 24);
            this.radProcessAll.TabIndex = 13;
            this.radProcessAll.TabStop = true;
            this.radProcessAll.Text = "Process ALL Reference Files";
            this.radProcessAll.CheckedChanged += new System.EventHandler(this.radProcessAll_CheckedChanged);
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.panel1);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new System.Drawing.Size(444, 242);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = " Modify Properties ";
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.panel3);
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(444, 242);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = " Modify Levels ";
            // 
            // panel3
            // 
            this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel3.Controls.Add(this.txtLevelsOff);
            this.panel3.Controls.Add(this.txtLevelsOn);
            this.panel3.Controls.Add(this.label5);
            this.panel3.Controls.Add(this.label4);
            this.panel3.Controls.Add(this.label3);
            this.panel3.Location = new System.Drawing.Point(4, 8);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(436, 232);
            this.panel3.TabIndex = 27;
            // 
            // txtLevelsOff
            // 
            this.txtLevelsOff.Location = new System.Drawing.Point(220, 48);
            this.txtLevelsOff.Multiline = true;
            this.txtLevelsOff.Name = "txtLevelsOff";
            this.txtLevelsOff.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtLevelsOff.Size = new System.Drawing.Size(206, 172);
            this.txtLevelsOff.TabIndex = 30;
            this.txtLevelsOff.Text = "";
            // 
            // txtLevelsOn
            // 
            this.txtLevelsOn.Location = new System.Drawing.Point(8, 48);
            this.txtLevelsOn.Multiline = true;
            this.txtLevelsOn.Name = "txtLevelsOn";
            this.txtLevelsOn.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtLevelsOn.Size = new System.Drawing.Size(206, 172);
            this.txtLevelsOn.TabIndex = 29;
            this.txtLevelsOn.Text = "";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(220, 32);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(100, 12);
            this.label5.TabIndex = 28;
            this.label5.Text = "Turn Levels OFF";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(8, 32);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(100, 12);
            this.label4.TabIndex = 27;
            this.label4.Text = "Turn Levels ON";
            // 
            // label3
            // 
            this.label3.BackColor = System.Drawing.Color.PaleGoldenrod;
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(0, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(432, 20);
            this.label3.TabIndex = 10;
            this.label3.Text = "Modify Attachment Levels";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // ModifyReference
            // 
            this.Controls.Add(this.tabControl1);
            this.Name = "ModifyReference";
            this.Size = new System.Drawing.Size(500, 320);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.tabPage3.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// Handle "checked changed" events of the CheckBoxes
        /// </summary>
        #region "Event Methods"
        private void chkSearchLogical_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            // Each search handler unlocks its text box on check; on uncheck it clears the text
            // before locking it, so no stale criterion is left behind to be read later.
            if (chkSearchLogical.Checked)
            {
                txtSearchLogical.ReadOnly = false;
                return;
            }
            txtSearchLogical.Text = "";
            txtSearchLogical.ReadOnly = true;
            return;
        }

        private void chkSearchDescription_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkSearchDescription.Checked)
            {
                txtSearchDescription.ReadOnly = false;
                return;
            }
            txtSearchDescription.Text = "";
            txtSearchDescription.ReadOnly = true;
            return;
        }

        private void chkSearchFileName_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkSearchFileName.Checked)
            {
                txtSearchFileName.ReadOnly = false;
                return;
            }
            txtSearchFileName.Text = "";
            txtSearchFileName.ReadOnly = true;
            return;
        }

        private void chkSearchModel_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkSearchModel.Checked)
            {
                txtSearchModel.ReadOnly = false;
                return;
            }
            txtSearchModel.Text = "";
            txtSearchModel.ReadOnly = true;
            return;
        }

        /// <summary>
        /// The modify handlers follow the same rule: unchecked means an empty, read-only box, so a
        /// reader can take non-empty text as a requested change.
        /// </summary>
        private void chkModifyLogical_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkModifyLogical.Checked)
            {
                txtModifyLogical.ReadOnly = false;
                return;
            }
            txtModifyLogical.Text = "";
            txtModifyLogical.ReadOnly = true;
            return;
        }

        private void chkModifyDescription_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkModifyDescription.Checked)
            {
                txtModifyDescription.ReadOnly = false;
                return;
            }
            txtModifyDescription.Text = "";
            txtModifyDescription.ReadOnly = true;
            return;
        }

        private void chkModifyFileName_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkModifyFileName.Checked)
            {
                txtModifyFileName.ReadOnly = false;
                return;
            }
            txtModifyFileName.Text = "";
            txtModifyFileName.ReadOnly = true;
            return;
        }

        private void chkModifyModel_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkModifyModel.Checked)
            {
                txtModifyModel.ReadOnly = false;
                return;
            }
            txtModifyModel.Text = "";
            txtModifyModel.ReadOnly = true;
            return;
        }

        private void chkModifyTrueScale_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (chkModifyTrueScale.Checked)
            {
                // Checking the box preselects index 0, which is "True", so a value is chosen as
                // soon as the combo is enabled.
                cboModifyTrueScale.SelectedIndex = 0;
                cboModifyTrueScale.Enabled = true;
                // Switching the back colour between Window and Control makes the combo look
                // editable or locked, to match the read-only text boxes.
                cboModifyTrueScale.BackColor = Color.FromKnownColor(KnownColor.Window);
                return;
            }
            // Index -1 clears the selection, so SelectedItem is null while true scale is not being
            // changed.
            cboModifyTrueScale.SelectedIndex = -1;
            cboModifyTrueScale.Enabled = false;
            cboModifyTrueScale.BackColor = Color.FromKnownColor(KnownColor.Control);
            return;
        }

        #endregion

        private void HandleRadioButtons()
        {
            //turn off search fields if "process all" has been chosen
            if (radProcessAll.Checked)
            {
                // Disabling the panel does not change the Checked states. Setting each one to
                // false fires its handler, which empties and locks the paired text box. A box that
                // was already unchecked raises no event and keeps its already-empty text.
                panel2.Enabled = false;
                chkSearchLogical.Checked = false;
                chkSearchDescription.Checked = false;
                chkSearchFileName.Checked = false;
                chkSearchModel.Checked = false;
            }
            else   //turn on "process specified" group box
            {
                // Re-enabling leaves every search box unchecked, so the user must tick each
                // criterion to use it.
                panel2.Enabled = true;
            }
        }

        private void comboBox1_SelectedIndexChanged(System.Object sender, System.EventArgs e)
        {
            HandleRadioButtons();
        }

        /// <summary>
        /// CheckedChanged fires both when the button gains and when it loses its check, so
        /// selecting "process specified" also reaches HandleRadioButtons through this handler.
        /// </summary>
        private void radProcessAll_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            HandleRadioButtons();
        }
    }	
}
