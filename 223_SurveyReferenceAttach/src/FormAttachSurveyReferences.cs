/*
 * A modal MicroStation dialog where the user picks a survey file and chooses which of four logical
 * reference names (DREX, GDTM, TOPO, UTEX) to attach it under. The constructor unchecks and
 * disables any name already in use. Editing the file path runs ValidateForm, which enables Attach
 * only when the file exists and at least one box is checked. Clicking Attach copies the checked
 * names and the path into the public fields, and the form then closes with OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;  // NuGet Package MicroStationDGN CE
using System.IO;
using System.Reflection;

namespace SurveyReferenceAttach
{
    public class FormAttachSurveyReferences : Form
    {
        private Label label1;
        private System.Windows.Forms.TextBox textBoxSurveyFilename;
        private Button buttonBrowse;
        private GroupBox groupBox1;
        private CheckBox checkBoxUTEX;
        private CheckBox checkBoxTOPO;
        private CheckBox checkBoxGDTM;
        private CheckBox checkBoxDREX;
        private Button buttonAttach;
        private Button buttonbuttonCancel;

        /// <summary>
        /// Filled by buttonAttach_Click in the fixed order DREX, GDTM, TOPO, UTEX, and left empty
        /// if the dialog is cancelled.
        /// </summary>
        public List<string> attachmentNames = new List<string>();
        /// <summary>
        /// Holds the text box path at the moment Attach was clicked, or stays an empty string on
        /// Cancel.
        /// </summary>
        public string referenceFilename = "";

        private System.ComponentModel.IContainer components = null;


        /// <summary>
        /// existingLogicalNames must not be null because Count is read directly. Matching ignores
        /// case, so "Topo" or "TOPO" both lock the TOPO box.
        /// </summary>
        public FormAttachSurveyReferences(List<string> existingLogicalNames)
        {
            InitializeComponent();
            // Must follow InitializeComponent, which sets a plain title that this replaces with
            // one showing the assembly version.
            this.Text = "Attach Survey Reference (v."+
                Assembly.GetExecutingAssembly().GetName().Version.ToString()+")";

            if (existingLogicalNames.Count > 0)
            {
                if ( existingLogicalNames.Contains("drex", StringComparer.OrdinalIgnoreCase) )
                {
                    // Unchecking matters as well as disabling, because buttonAttach_Click reads
                    // only Checked, so this keeps an existing name out of attachmentNames.
                    checkBoxDREX.Checked = false;
                    checkBoxDREX.Enabled = false;
                    checkBoxDREX.Text = "DREX - exists";
                }
                if (existingLogicalNames.Contains("gdtm", StringComparer.OrdinalIgnoreCase))
                {
                    checkBoxGDTM.Checked = false;
                    checkBoxGDTM.Enabled = false;
                    checkBoxGDTM.Text = "GDTM - exists";
                }
                if (existingLogicalNames.Contains("topo", StringComparer.OrdinalIgnoreCase))
                {
                    checkBoxTOPO.Checked = false;
                    checkBoxTOPO.Enabled = false;
                    checkBoxTOPO.Text = "TOPO - exists";
                }
                if (existingLogicalNames.Contains("utex", StringComparer.OrdinalIgnoreCase))
                {
                    checkBoxUTEX.Checked = false;
                    checkBoxUTEX.Enabled = false;
                    checkBoxUTEX.Text = "UTEX - exists";
                }
            }

        }


        private void textBox1_TextChanged(object sender, EventArgs e)
        {
            ValidateForm();
        }


        private void ValidateForm()
        {
            bool isValid = true;
            // Attach is turned off first and re-enabled only if both tests pass, so any failure
            // leaves it off.
            buttonAttach.Enabled = false;

            // File.Exists is false for an empty or partly typed path, so Attach stays disabled
            // until a real file is named.
            if (!File.Exists(textBoxSurveyFilename.Text)) isValid = false;

            bool isNameValid = false;
            // By De Morgan this is true when any of the four boxes is checked. For example, only
            // UTEX checked passes through the right-hand term, while all four unchecked fails.
            if ( ! (!checkBoxDREX.Checked && !checkBoxGDTM.Checked && !checkBoxTOPO.Checked) ||
                checkBoxUTEX.Checked)
            {
                isNameValid = true;
            }

            if (isValid && isNameValid)
            {
                buttonAttach.Enabled = true;
            }
        }


        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            // Browsing starts in the survey folder under the value of the workset root
            // configuration variable.
            string folder = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
	
            OpenFileDialog FileOpenDialog = new OpenFileDialog();
            FileOpenDialog.InitialDirectory = folder+"\\survey";
            FileOpenDialog.Multiselect = false;
            FileOpenDialog.RestoreDirectory = true;

            // Cancelling leaves the text box unchanged. Setting Text raises TextChanged, which
            // revalidates.
            if (DialogResult.OK == FileOpenDialog.ShowDialog())
            {
                this.textBoxSurveyFilename.Text = FileOpenDialog.FileName;
            }

        }


        private void buttonAttach_Click(object sender, EventArgs e)
        {
            // Runs before the form closes, because the button's DialogResult is OK.
            if (checkBoxDREX.Checked) attachmentNames.Add("DREX");
            if (checkBoxGDTM.Checked) attachmentNames.Add("GDTM");
            if (checkBoxTOPO.Checked) attachmentNames.Add("TOPO");
            if (checkBoxUTEX.Checked) attachmentNames.Add("UTEX");

            referenceFilename = textBoxSurveyFilename.Text;
        }

        /// <summary>
        /// Wired in InitializeComponent, so every edit, whether typed or from Browse, re-checks the
        /// form.
        /// </summary>
        private void textBoxSurveyFilename_TextChanged(object sender, EventArgs e)
        {
            ValidateForm();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Only an explicit Dispose call, not finalization, releases components.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxSurveyFilename = new System.Windows.Forms.TextBox();
            this.buttonBrowse = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.checkBoxUTEX = new System.Windows.Forms.CheckBox();
            this.checkBoxTOPO = new System.Windows.Forms.CheckBox();
            this.checkBoxGDTM = new System.Windows.Forms.CheckBox();
            this.checkBoxDREX = new System.Windows.Forms.CheckBox();
            this.buttonAttach = new System.Windows.Forms.Button();
            this.buttonbuttonCancel = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(13, 13);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(112, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Survey Reference File";
            // 
            // textBoxSurveyFilename
            // 
            this.textBoxSurveyFilename.Location = new System.Drawing.Point(13, 41);
            this.textBoxSurveyFilename.Name = "textBoxSurveyFilename";
            this.textBoxSurveyFilename.Size = new System.Drawing.Size(378, 20);
            this.textBoxSurveyFilename.TabIndex = 1;
            this.textBoxSurveyFilename.TextChanged += new System.EventHandler(this.textBoxSurveyFilename_TextChanged);
            // 
            // buttonBrowse
            // 
            this.buttonBrowse.Location = new System.Drawing.Point(316, 67);
            this.buttonBrowse.Name = "buttonBrowse";
            this.buttonBrowse.Size = new System.Drawing.Size(75, 23);
            this.buttonBrowse.TabIndex = 2;
            this.buttonBrowse.Text = "Browse";
            this.buttonBrowse.UseVisualStyleBackColor = true;
            this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.checkBoxUTEX);
            this.groupBox1.Controls.Add(this.checkBoxTOPO);
            this.groupBox1.Controls.Add(this.checkBoxGDTM);
            this.groupBox1.Controls.Add(this.checkBoxDREX);
            this.groupBox1.Location = new System.Drawing.Point(13, 67);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(216, 99);
            this.groupBox1.TabIndex = 3;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Logical Reference Attachments";
            // 
            // checkBoxUTEX
            // 
            this.checkBoxUTEX.AutoSize = true;
            this.checkBoxUTEX.Checked = true;
            this.checkBoxUTEX.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxUTEX.Location = new System.Drawing.Point(107, 63);
            this.checkBoxUTEX.Name = "checkBoxUTEX";
            this.checkBoxUTEX.Size = new System.Drawing.Size(55, 17);
            this.checkBoxUTEX.TabIndex = 3;
            this.checkBoxUTEX.Text = "UTEX";
            this.checkBoxUTEX.UseVisualStyleBackColor = true;
            // 
            // checkBoxTOPO
            // 
            this.checkBoxTOPO.AutoSize = true;
            this.checkBoxTOPO.Checked = true;
            this.checkBoxTOPO.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxTOPO.Location = new System.Drawing.Point(107, 30);
            this.checkBoxTOPO.Name = "checkBoxTOPO";
            this.checkBoxTOPO.Size = new System.Drawing.Size(56, 17);
            this.checkBoxTOPO.TabIndex = 2;
            this.checkBoxTOPO.Text = "TOPO";
            this.checkBoxTOPO.UseVisualStyleBackColor = true;
            // 
            // checkBoxGDTM
            // 
            this.checkBoxGDTM.AutoSize = true;
            this.checkBoxGDTM.Checked = true;
            this.checkBoxGDTM.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxGDTM.Location = new System.Drawing.Point(6, 63);
            this.checkBoxGDTM.Name = "checkBoxGDTM";
            this.checkBoxGDTM.Size = new System.Drawing.Size(58, 17);
            this.checkBoxGDTM.TabIndex = 1;
            this.checkBoxGDTM.Text = "GDTM";
            this.checkBoxGDTM.UseVisualStyleBackColor = true;
            // 
            // checkBoxDREX
            // 
            this.checkBoxDREX.AutoSize = true;
            this.checkBoxDREX.Checked = true;
            this.checkBoxDREX.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxDREX.Location = new System.Drawing.Point(6, 30);
            this.checkBoxDREX.Name = "checkBoxDREX";
            this.checkBoxDREX.Size = new System.Drawing.Size(56, 17);
            this.checkBoxDREX.TabIndex = 0;
            this.checkBoxDREX.Text = "DREX";
            this.checkBoxDREX.UseVisualStyleBackColor = true;
            // 
            // buttonAttach
            // 
            this.buttonAttach.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonAttach.Enabled = false;
            this.buttonAttach.Location = new System.Drawing.Point(235, 143);
            this.buttonAttach.Name = "buttonAttach";
            this.buttonAttach.Size = new System.Drawing.Size(75, 23);
            this.buttonAttach.TabIndex = 4;
            this.buttonAttach.Text = "Attach";
            this.buttonAttach.UseVisualStyleBackColor = true;
            this.buttonAttach.Click += new System.EventHandler(this.buttonAttach_Click);
            // 
            // buttonbuttonCancel
            // 
            this.buttonbuttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonbuttonCancel.Location = new System.Drawing.Point(316, 143);
            this.buttonbuttonCancel.Name = "buttonbuttonCancel";
            this.buttonbuttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonbuttonCancel.TabIndex = 5;
            this.buttonbuttonCancel.Text = "Cancel";
            this.buttonbuttonCancel.UseVisualStyleBackColor = true;
            // 
            // FormAttachSurveyReferences
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(405, 181);
            this.Controls.Add(this.buttonbuttonCancel);
            this.Controls.Add(this.buttonAttach);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.buttonBrowse);
            this.Controls.Add(this.textBoxSurveyFilename);
            this.Controls.Add(this.label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormAttachSurveyReferences";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "Attach Survey References";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
