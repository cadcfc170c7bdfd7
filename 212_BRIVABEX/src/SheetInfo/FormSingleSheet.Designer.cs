using Bentley.DgnPlatformNET;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SheetInfo
{
    partial class FormSingleSheet
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if(disposing && (components != null))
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormSingleSheet));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.textBoxSheetTitle_Bottom = new System.Windows.Forms.TextBox();
            this.label41 = new System.Windows.Forms.Label();
            this.textBoxSheetTitle_Top = new System.Windows.Forms.TextBox();
            this.label40 = new System.Windows.Forms.Label();
            this.textBoxSheetSequence = new System.Windows.Forms.TextBox();
            this.label39 = new System.Windows.Forms.Label();
            this.textBoxSheetNumber = new System.Windows.Forms.TextBox();
            this.textBoxSheetTitle = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxSheetTitleStructures = new System.Windows.Forms.TextBox();
            this.groupBoxProfessionalInfo = new System.Windows.Forms.GroupBox();
            this.buttonSelectProfessional = new System.Windows.Forms.Button();
            this.label38 = new System.Windows.Forms.Label();
            this.textBoxZip = new System.Windows.Forms.TextBox();
            this.label24 = new System.Windows.Forms.Label();
            this.textBoxState = new System.Windows.Forms.TextBox();
            this.textBoxFACNote = new System.Windows.Forms.TextBox();
            this.label23 = new System.Windows.Forms.Label();
            this.label32 = new System.Windows.Forms.Label();
            this.comboBoxProfessionalType = new System.Windows.Forms.ComboBox();
            this.label31 = new System.Windows.Forms.Label();
            this.comboBoxProfessional = new System.Windows.Forms.ComboBox();
            this.textBoxCity = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.textBoxStreet = new System.Windows.Forms.TextBox();
            this.textBoxCompanyName = new System.Windows.Forms.TextBox();
            this.labelCompanyStreet = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.textBoxLicenseNumber = new System.Windows.Forms.TextBox();
            this.textBoxProfessionalName = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.textBoxFax = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.textBoxPhone = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.groupBoxBridgeInfo = new System.Windows.Forms.GroupBox();
            this.textBoxBridgeDescriptionBottom = new System.Windows.Forms.TextBox();
            this.label43 = new System.Windows.Forms.Label();
            this.textBoxBridgeDescriptionTop = new System.Windows.Forms.TextBox();
            this.label35 = new System.Windows.Forms.Label();
            this.label42 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.label36 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.label37 = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.label33 = new System.Windows.Forms.Label();
            this.label34 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.textBoxDrawnByDate = new System.Windows.Forms.TextBox();
            this.label19 = new System.Windows.Forms.Label();
            this.textBoxBridgeDescription = new System.Windows.Forms.TextBox();
            this.label22 = new System.Windows.Forms.Label();
            this.textBoxDesignCheckedByDate = new System.Windows.Forms.TextBox();
            this.textBoxDesignByDate = new System.Windows.Forms.TextBox();
            this.textBoxDrawingCheckedByDate = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.textBoxDesignCheckedBy = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.textBoxDesignBy = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.textBoxDrawingCheckedBy = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.textBoxDrawnBy = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.textBoxBridgeNumber = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.groupBoxProjectInfo = new System.Windows.Forms.GroupBox();
            this.textBoxRoadwayID = new System.Windows.Forms.TextBox();
            this.label18 = new System.Windows.Forms.Label();
            this.label30 = new System.Windows.Forms.Label();
            this.label28 = new System.Windows.Forms.Label();
            this.label29 = new System.Windows.Forms.Label();
            this.comboBoxBottomCounty = new System.Windows.Forms.ComboBox();
            this.comboBoxTopCounty = new System.Windows.Forms.ComboBox();
            this.textBoxRoadNumber = new System.Windows.Forms.TextBox();
            this.comboBoxMiddleCounty = new System.Windows.Forms.ComboBox();
            this.label20 = new System.Windows.Forms.Label();
            this.textBoxFinancialProjectId = new System.Windows.Forms.TextBox();
            this.label26 = new System.Windows.Forms.Label();
            this.label27 = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.label44 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.groupBoxProfessionalInfo.SuspendLayout();
            this.groupBoxBridgeInfo.SuspendLayout();
            this.groupBoxProjectInfo.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label44);
            this.groupBox1.Controls.Add(this.checkBox1);
            this.groupBox1.Controls.Add(this.textBoxSheetTitle_Bottom);
            this.groupBox1.Controls.Add(this.label41);
            this.groupBox1.Controls.Add(this.textBoxSheetTitle_Top);
            this.groupBox1.Controls.Add(this.label40);
            this.groupBox1.Controls.Add(this.textBoxSheetSequence);
            this.groupBox1.Controls.Add(this.label39);
            this.groupBox1.Controls.Add(this.textBoxSheetNumber);
            this.groupBox1.Controls.Add(this.textBoxSheetTitle);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new System.Drawing.Point(13, 13);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(473, 187);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Sheet Information";
            // 
            // textBoxSheetTitle_Bottom
            // 
            this.textBoxSheetTitle_Bottom.Location = new System.Drawing.Point(127, 73);
            this.textBoxSheetTitle_Bottom.Name = "textBoxSheetTitle_Bottom";
            this.textBoxSheetTitle_Bottom.Size = new System.Drawing.Size(340, 20);
            this.textBoxSheetTitle_Bottom.TabIndex = 2;
            // 
            // label41
            // 
            this.label41.AutoSize = true;
            this.label41.Location = new System.Drawing.Point(10, 80);
            this.label41.Name = "label41";
            this.label41.Size = new System.Drawing.Size(100, 13);
            this.label41.TabIndex = 8;
            this.label41.Text = "Sheet Title (Bottom)";
            // 
            // textBoxSheetTitle_Top
            // 
            this.textBoxSheetTitle_Top.Location = new System.Drawing.Point(127, 23);
            this.textBoxSheetTitle_Top.Name = "textBoxSheetTitle_Top";
            this.textBoxSheetTitle_Top.Size = new System.Drawing.Size(340, 20);
            this.textBoxSheetTitle_Top.TabIndex = 0;
            // 
            // label40
            // 
            this.label40.AutoSize = true;
            this.label40.Location = new System.Drawing.Point(10, 31);
            this.label40.Name = "label40";
            this.label40.Size = new System.Drawing.Size(86, 13);
            this.label40.TabIndex = 6;
            this.label40.Text = "Sheet Title (Top)";
            // 
            // textBoxSheetSequence
            // 
            this.textBoxSheetSequence.Location = new System.Drawing.Point(127, 124);
            this.textBoxSheetSequence.Name = "textBoxSheetSequence";
            this.textBoxSheetSequence.Size = new System.Drawing.Size(88, 20);
            this.textBoxSheetSequence.TabIndex = 4;
            // 
            // label39
            // 
            this.label39.AutoSize = true;
            this.label39.Location = new System.Drawing.Point(9, 127);
            this.label39.Name = "label39";
            this.label39.Size = new System.Drawing.Size(87, 13);
            this.label39.TabIndex = 4;
            this.label39.Text = "Sheet Sequence";
            // 
            // textBoxSheetNumber
            // 
            this.textBoxSheetNumber.Location = new System.Drawing.Point(127, 98);
            this.textBoxSheetNumber.Name = "textBoxSheetNumber";
            this.textBoxSheetNumber.Size = new System.Drawing.Size(88, 20);
            this.textBoxSheetNumber.TabIndex = 3;
            // 
            // textBoxSheetTitle
            // 
            this.textBoxSheetTitle.Location = new System.Drawing.Point(126, 49);
            this.textBoxSheetTitle.Name = "textBoxSheetTitle";
            this.textBoxSheetTitle.Size = new System.Drawing.Size(340, 20);
            this.textBoxSheetTitle.TabIndex = 1;
            this.textBoxSheetTitle.TextChanged += new System.EventHandler(this.textBoxSheetTitle_TextChanged);
            this.textBoxSheetTitle.MouseHover += new System.EventHandler(this.textBoxSheetTitleRoadway_MouseHover);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 101);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(75, 13);
            this.label2.TabIndex = 1;
            this.label2.Text = "Sheet Number";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(10, 56);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(98, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Sheet Title (Middle)";
            // 
            // textBoxSheetTitleStructures
            // 
            this.textBoxSheetTitleStructures.Location = new System.Drawing.Point(65, 530);
            this.textBoxSheetTitleStructures.Name = "textBoxSheetTitleStructures";
            this.textBoxSheetTitleStructures.Size = new System.Drawing.Size(61, 20);
            this.textBoxSheetTitleStructures.TabIndex = 3;
            this.textBoxSheetTitleStructures.Visible = false;
            this.textBoxSheetTitleStructures.MouseHover += new System.EventHandler(this.textBoxSheetTitleStructures_MouseHover);
            // 
            // groupBoxProfessionalInfo
            // 
            this.groupBoxProfessionalInfo.Controls.Add(this.buttonSelectProfessional);
            this.groupBoxProfessionalInfo.Controls.Add(this.label38);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxZip);
            this.groupBoxProfessionalInfo.Controls.Add(this.label24);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxState);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxFACNote);
            this.groupBoxProfessionalInfo.Controls.Add(this.label23);
            this.groupBoxProfessionalInfo.Controls.Add(this.label32);
            this.groupBoxProfessionalInfo.Controls.Add(this.comboBoxProfessionalType);
            this.groupBoxProfessionalInfo.Controls.Add(this.label31);
            this.groupBoxProfessionalInfo.Controls.Add(this.comboBoxProfessional);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxCity);
            this.groupBoxProfessionalInfo.Controls.Add(this.label9);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxStreet);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxCompanyName);
            this.groupBoxProfessionalInfo.Controls.Add(this.labelCompanyStreet);
            this.groupBoxProfessionalInfo.Controls.Add(this.label6);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxLicenseNumber);
            this.groupBoxProfessionalInfo.Controls.Add(this.textBoxProfessionalName);
            this.groupBoxProfessionalInfo.Controls.Add(this.label3);
            this.groupBoxProfessionalInfo.Controls.Add(this.label4);
            this.groupBoxProfessionalInfo.Location = new System.Drawing.Point(13, 206);
            this.groupBoxProfessionalInfo.Name = "groupBoxProfessionalInfo";
            this.groupBoxProfessionalInfo.Size = new System.Drawing.Size(474, 291);
            this.groupBoxProfessionalInfo.TabIndex = 4;
            this.groupBoxProfessionalInfo.TabStop = false;
            this.groupBoxProfessionalInfo.Text = "Professional Information";
            // 
            // buttonSelectProfessional
            // 
            this.buttonSelectProfessional.Location = new System.Drawing.Point(436, 25);
            this.buttonSelectProfessional.Name = "buttonSelectProfessional";
            this.buttonSelectProfessional.Size = new System.Drawing.Size(30, 21);
            this.buttonSelectProfessional.TabIndex = 24;
            this.buttonSelectProfessional.Text = "...";
            this.buttonSelectProfessional.UseVisualStyleBackColor = true;
            this.buttonSelectProfessional.Click += new System.EventHandler(this.buttonSelectProfessional_Click);
            // 
            // label38
            // 
            this.label38.AutoSize = true;
            this.label38.Location = new System.Drawing.Point(8, 29);
            this.label38.Name = "label38";
            this.label38.Size = new System.Drawing.Size(97, 13);
            this.label38.TabIndex = 6;
            this.label38.Text = "Select Professional";
            // 
            // textBoxZip
            // 
            this.textBoxZip.Location = new System.Drawing.Point(121, 228);
            this.textBoxZip.Name = "textBoxZip";
            this.textBoxZip.Size = new System.Drawing.Size(345, 20);
            this.textBoxZip.TabIndex = 8;
            // 
            // label24
            // 
            this.label24.AutoSize = true;
            this.label24.Location = new System.Drawing.Point(8, 231);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(22, 13);
            this.label24.TabIndex = 15;
            this.label24.Text = "Zip";
            // 
            // textBoxState
            // 
            this.textBoxState.Location = new System.Drawing.Point(121, 203);
            this.textBoxState.Name = "textBoxState";
            this.textBoxState.Size = new System.Drawing.Size(345, 20);
            this.textBoxState.TabIndex = 7;
            // 
            // textBoxFACNote
            // 
            this.textBoxFACNote.Location = new System.Drawing.Point(121, 253);
            this.textBoxFACNote.Name = "textBoxFACNote";
            this.textBoxFACNote.Size = new System.Drawing.Size(346, 20);
            this.textBoxFACNote.TabIndex = 9;
            this.textBoxFACNote.MouseHover += new System.EventHandler(this.textBoxFACNote_MouseHover);
            // 
            // label23
            // 
            this.label23.AutoSize = true;
            this.label23.Location = new System.Drawing.Point(8, 206);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(32, 13);
            this.label23.TabIndex = 15;
            this.label23.Text = "State";
            // 
            // label32
            // 
            this.label32.AutoSize = true;
            this.label32.Location = new System.Drawing.Point(8, 256);
            this.label32.Name = "label32";
            this.label32.Size = new System.Drawing.Size(59, 13);
            this.label32.TabIndex = 21;
            this.label32.Text = "F.A.C Note";
            // 
            // comboBoxProfessionalType
            // 
            this.comboBoxProfessionalType.FormattingEnabled = true;
            this.comboBoxProfessionalType.Location = new System.Drawing.Point(121, 77);
            this.comboBoxProfessionalType.Name = "comboBoxProfessionalType";
            this.comboBoxProfessionalType.Size = new System.Drawing.Size(345, 21);
            this.comboBoxProfessionalType.TabIndex = 2;
            this.comboBoxProfessionalType.SelectedIndexChanged += new System.EventHandler(this.comboBoxProfessionalType_SelectedIndexChanged);
            // 
            // label31
            // 
            this.label31.AutoSize = true;
            this.label31.Location = new System.Drawing.Point(8, 80);
            this.label31.Name = "label31";
            this.label31.Size = new System.Drawing.Size(91, 13);
            this.label31.TabIndex = 20;
            this.label31.Text = "Professional Type";
            // 
            // comboBoxProfessional
            // 
            this.comboBoxProfessional.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxProfessional.FormattingEnabled = true;
            this.comboBoxProfessional.Location = new System.Drawing.Point(121, 26);
            this.comboBoxProfessional.Name = "comboBoxProfessional";
            this.comboBoxProfessional.Size = new System.Drawing.Size(309, 21);
            this.comboBoxProfessional.TabIndex = 0;
            this.comboBoxProfessional.SelectedValueChanged += new System.EventHandler(this.comboBoxProfessional_SelectedValueChanged);
            // 
            // textBoxCity
            // 
            this.textBoxCity.Location = new System.Drawing.Point(121, 178);
            this.textBoxCity.Name = "textBoxCity";
            this.textBoxCity.Size = new System.Drawing.Size(345, 20);
            this.textBoxCity.TabIndex = 6;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(8, 181);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(24, 13);
            this.label9.TabIndex = 12;
            this.label9.Text = "City";
            // 
            // textBoxStreet
            // 
            this.textBoxStreet.Location = new System.Drawing.Point(121, 153);
            this.textBoxStreet.Name = "textBoxStreet";
            this.textBoxStreet.Size = new System.Drawing.Size(345, 20);
            this.textBoxStreet.TabIndex = 5;
            // 
            // textBoxCompanyName
            // 
            this.textBoxCompanyName.Location = new System.Drawing.Point(121, 128);
            this.textBoxCompanyName.Name = "textBoxCompanyName";
            this.textBoxCompanyName.Size = new System.Drawing.Size(345, 20);
            this.textBoxCompanyName.TabIndex = 4;
            // 
            // labelCompanyStreet
            // 
            this.labelCompanyStreet.AutoSize = true;
            this.labelCompanyStreet.Location = new System.Drawing.Point(8, 156);
            this.labelCompanyStreet.Name = "labelCompanyStreet";
            this.labelCompanyStreet.Size = new System.Drawing.Size(35, 13);
            this.labelCompanyStreet.TabIndex = 9;
            this.labelCompanyStreet.Text = "Street";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(8, 131);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(82, 13);
            this.label6.TabIndex = 8;
            this.label6.Text = "Company Name";
            // 
            // textBoxLicenseNumber
            // 
            this.textBoxLicenseNumber.Location = new System.Drawing.Point(121, 103);
            this.textBoxLicenseNumber.Name = "textBoxLicenseNumber";
            this.textBoxLicenseNumber.Size = new System.Drawing.Size(345, 20);
            this.textBoxLicenseNumber.TabIndex = 3;
            // 
            // textBoxProfessionalName
            // 
            this.textBoxProfessionalName.Location = new System.Drawing.Point(121, 52);
            this.textBoxProfessionalName.Name = "textBoxProfessionalName";
            this.textBoxProfessionalName.Size = new System.Drawing.Size(345, 20);
            this.textBoxProfessionalName.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(8, 106);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(84, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "License Number";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(8, 55);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(95, 13);
            this.label4.TabIndex = 4;
            this.label4.Text = "Professional Name";
            // 
            // textBoxFax
            // 
            this.textBoxFax.Location = new System.Drawing.Point(65, 583);
            this.textBoxFax.Name = "textBoxFax";
            this.textBoxFax.Size = new System.Drawing.Size(61, 20);
            this.textBoxFax.TabIndex = 22;
            this.textBoxFax.Visible = false;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(21, 590);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(24, 13);
            this.label7.TabIndex = 16;
            this.label7.Text = "Fax";
            this.label7.Visible = false;
            // 
            // textBoxPhone
            // 
            this.textBoxPhone.Location = new System.Drawing.Point(65, 557);
            this.textBoxPhone.Name = "textBoxPhone";
            this.textBoxPhone.Size = new System.Drawing.Size(61, 20);
            this.textBoxPhone.TabIndex = 21;
            this.textBoxPhone.Visible = false;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(21, 564);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(38, 13);
            this.label8.TabIndex = 13;
            this.label8.Text = "Phone";
            this.label8.Visible = false;
            // 
            // groupBoxBridgeInfo
            // 
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxBridgeDescriptionBottom);
            this.groupBoxBridgeInfo.Controls.Add(this.label43);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxBridgeDescriptionTop);
            this.groupBoxBridgeInfo.Controls.Add(this.label35);
            this.groupBoxBridgeInfo.Controls.Add(this.label42);
            this.groupBoxBridgeInfo.Controls.Add(this.label21);
            this.groupBoxBridgeInfo.Controls.Add(this.label36);
            this.groupBoxBridgeInfo.Controls.Add(this.label15);
            this.groupBoxBridgeInfo.Controls.Add(this.label37);
            this.groupBoxBridgeInfo.Controls.Add(this.label25);
            this.groupBoxBridgeInfo.Controls.Add(this.label33);
            this.groupBoxBridgeInfo.Controls.Add(this.label34);
            this.groupBoxBridgeInfo.Controls.Add(this.label16);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDrawnByDate);
            this.groupBoxBridgeInfo.Controls.Add(this.label19);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxBridgeDescription);
            this.groupBoxBridgeInfo.Controls.Add(this.label22);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDesignCheckedByDate);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDesignByDate);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDrawingCheckedByDate);
            this.groupBoxBridgeInfo.Controls.Add(this.label17);
            this.groupBoxBridgeInfo.Controls.Add(this.label14);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDesignCheckedBy);
            this.groupBoxBridgeInfo.Controls.Add(this.label12);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDesignBy);
            this.groupBoxBridgeInfo.Controls.Add(this.label13);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDrawingCheckedBy);
            this.groupBoxBridgeInfo.Controls.Add(this.label11);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxDrawnBy);
            this.groupBoxBridgeInfo.Controls.Add(this.label10);
            this.groupBoxBridgeInfo.Controls.Add(this.textBoxBridgeNumber);
            this.groupBoxBridgeInfo.Controls.Add(this.label5);
            this.groupBoxBridgeInfo.Location = new System.Drawing.Point(514, 206);
            this.groupBoxBridgeInfo.Name = "groupBoxBridgeInfo";
            this.groupBoxBridgeInfo.Size = new System.Drawing.Size(446, 291);
            this.groupBoxBridgeInfo.TabIndex = 5;
            this.groupBoxBridgeInfo.TabStop = false;
            this.groupBoxBridgeInfo.Text = "Bridge Information";
            // 
            // textBoxBridgeDescriptionBottom
            // 
            this.textBoxBridgeDescriptionBottom.Location = new System.Drawing.Point(130, 101);
            this.textBoxBridgeDescriptionBottom.Name = "textBoxBridgeDescriptionBottom";
            this.textBoxBridgeDescriptionBottom.Size = new System.Drawing.Size(300, 20);
            this.textBoxBridgeDescriptionBottom.TabIndex = 3;
            // 
            // label43
            // 
            this.label43.AutoSize = true;
            this.label43.Location = new System.Drawing.Point(11, 108);
            this.label43.Name = "label43";
            this.label43.Size = new System.Drawing.Size(113, 13);
            this.label43.TabIndex = 42;
            this.label43.Text = "Project Name (Bottom)";
            // 
            // textBoxBridgeDescriptionTop
            // 
            this.textBoxBridgeDescriptionTop.Location = new System.Drawing.Point(130, 50);
            this.textBoxBridgeDescriptionTop.Name = "textBoxBridgeDescriptionTop";
            this.textBoxBridgeDescriptionTop.Size = new System.Drawing.Size(300, 20);
            this.textBoxBridgeDescriptionTop.TabIndex = 1;
            // 
            // label35
            // 
            this.label35.AutoSize = true;
            this.label35.Location = new System.Drawing.Point(234, 221);
            this.label35.Name = "label35";
            this.label35.Size = new System.Drawing.Size(30, 13);
            this.label35.TabIndex = 32;
            this.label35.Text = "Date";
            // 
            // label42
            // 
            this.label42.AutoSize = true;
            this.label42.Location = new System.Drawing.Point(11, 57);
            this.label42.Name = "label42";
            this.label42.Size = new System.Drawing.Size(99, 13);
            this.label42.TabIndex = 40;
            this.label42.Text = "Project Name (Top)";
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new System.Drawing.Point(234, 194);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(30, 13);
            this.label21.TabIndex = 32;
            this.label21.Text = "Date";
            // 
            // label36
            // 
            this.label36.AutoSize = true;
            this.label36.Location = new System.Drawing.Point(384, 221);
            this.label36.Name = "label36";
            this.label36.Size = new System.Drawing.Size(48, 13);
            this.label36.TabIndex = 34;
            this.label36.Text = "(MM-YY)";
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(234, 170);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(30, 13);
            this.label15.TabIndex = 32;
            this.label15.Text = "Date";
            // 
            // label37
            // 
            this.label37.AutoSize = true;
            this.label37.Location = new System.Drawing.Point(171, 221);
            this.label37.Name = "label37";
            this.label37.Size = new System.Drawing.Size(34, 13);
            this.label37.TabIndex = 33;
            this.label37.Text = "(XXX)";
            // 
            // label25
            // 
            this.label25.AutoSize = true;
            this.label25.Location = new System.Drawing.Point(384, 194);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(48, 13);
            this.label25.TabIndex = 34;
            this.label25.Text = "(MM-YY)";
            // 
            // label33
            // 
            this.label33.AutoSize = true;
            this.label33.Location = new System.Drawing.Point(234, 141);
            this.label33.Name = "label33";
            this.label33.Size = new System.Drawing.Size(30, 13);
            this.label33.TabIndex = 21;
            this.label33.Text = "Date";
            // 
            // label34
            // 
            this.label34.AutoSize = true;
            this.label34.Location = new System.Drawing.Point(171, 194);
            this.label34.Name = "label34";
            this.label34.Size = new System.Drawing.Size(34, 13);
            this.label34.TabIndex = 33;
            this.label34.Text = "(XXX)";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(384, 170);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(48, 13);
            this.label16.TabIndex = 34;
            this.label16.Text = "(MM-YY)";
            // 
            // textBoxDrawnByDate
            // 
            this.textBoxDrawnByDate.Location = new System.Drawing.Point(270, 134);
            this.textBoxDrawnByDate.Name = "textBoxDrawnByDate";
            this.textBoxDrawnByDate.Size = new System.Drawing.Size(108, 20);
            this.textBoxDrawnByDate.TabIndex = 8;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new System.Drawing.Point(171, 170);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(34, 13);
            this.label19.TabIndex = 33;
            this.label19.Text = "(XXX)";
            // 
            // textBoxBridgeDescription
            // 
            this.textBoxBridgeDescription.Location = new System.Drawing.Point(130, 76);
            this.textBoxBridgeDescription.Name = "textBoxBridgeDescription";
            this.textBoxBridgeDescription.Size = new System.Drawing.Size(300, 20);
            this.textBoxBridgeDescription.TabIndex = 2;
            this.textBoxBridgeDescription.MouseHover += new System.EventHandler(this.textBoxBridgeDescription_MouseHover);
            // 
            // label22
            // 
            this.label22.AutoSize = true;
            this.label22.Location = new System.Drawing.Point(11, 83);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(111, 13);
            this.label22.TabIndex = 38;
            this.label22.Text = "Project Name (Middle)";
            // 
            // textBoxDesignCheckedByDate
            // 
            this.textBoxDesignCheckedByDate.Location = new System.Drawing.Point(270, 214);
            this.textBoxDesignCheckedByDate.Name = "textBoxDesignCheckedByDate";
            this.textBoxDesignCheckedByDate.Size = new System.Drawing.Size(108, 20);
            this.textBoxDesignCheckedByDate.TabIndex = 11;
            // 
            // textBoxDesignByDate
            // 
            this.textBoxDesignByDate.Location = new System.Drawing.Point(270, 187);
            this.textBoxDesignByDate.Name = "textBoxDesignByDate";
            this.textBoxDesignByDate.Size = new System.Drawing.Size(108, 20);
            this.textBoxDesignByDate.TabIndex = 10;
            // 
            // textBoxDrawingCheckedByDate
            // 
            this.textBoxDrawingCheckedByDate.Location = new System.Drawing.Point(270, 163);
            this.textBoxDrawingCheckedByDate.Name = "textBoxDrawingCheckedByDate";
            this.textBoxDrawingCheckedByDate.Size = new System.Drawing.Size(108, 20);
            this.textBoxDrawingCheckedByDate.TabIndex = 9;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(384, 141);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(48, 13);
            this.label17.TabIndex = 31;
            this.label17.Text = "(MM-YY)";
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(171, 141);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(34, 13);
            this.label14.TabIndex = 28;
            this.label14.Text = "(XXX)";
            // 
            // textBoxDesignCheckedBy
            // 
            this.textBoxDesignCheckedBy.Location = new System.Drawing.Point(124, 214);
            this.textBoxDesignCheckedBy.Name = "textBoxDesignCheckedBy";
            this.textBoxDesignCheckedBy.Size = new System.Drawing.Size(41, 20);
            this.textBoxDesignCheckedBy.TabIndex = 7;
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(11, 221);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(100, 13);
            this.label12.TabIndex = 26;
            this.label12.Text = "Design Checked by";
            // 
            // textBoxDesignBy
            // 
            this.textBoxDesignBy.Location = new System.Drawing.Point(124, 187);
            this.textBoxDesignBy.Name = "textBoxDesignBy";
            this.textBoxDesignBy.Size = new System.Drawing.Size(41, 20);
            this.textBoxDesignBy.TabIndex = 6;
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(11, 194);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(55, 13);
            this.label13.TabIndex = 24;
            this.label13.Text = "Design By";
            // 
            // textBoxDrawingCheckedBy
            // 
            this.textBoxDrawingCheckedBy.Location = new System.Drawing.Point(124, 163);
            this.textBoxDrawingCheckedBy.Name = "textBoxDrawingCheckedBy";
            this.textBoxDrawingCheckedBy.Size = new System.Drawing.Size(41, 20);
            this.textBoxDrawingCheckedBy.TabIndex = 5;
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(11, 170);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(106, 13);
            this.label11.TabIndex = 22;
            this.label11.Text = "Drawing Checked by";
            // 
            // textBoxDrawnBy
            // 
            this.textBoxDrawnBy.Location = new System.Drawing.Point(124, 134);
            this.textBoxDrawnBy.Name = "textBoxDrawnBy";
            this.textBoxDrawnBy.Size = new System.Drawing.Size(41, 20);
            this.textBoxDrawnBy.TabIndex = 4;
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(11, 141);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(53, 13);
            this.label10.TabIndex = 20;
            this.label10.Text = "Drawn By";
            // 
            // textBoxBridgeNumber
            // 
            this.textBoxBridgeNumber.Location = new System.Drawing.Point(122, 24);
            this.textBoxBridgeNumber.Name = "textBoxBridgeNumber";
            this.textBoxBridgeNumber.Size = new System.Drawing.Size(121, 20);
            this.textBoxBridgeNumber.TabIndex = 0;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(11, 31);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(77, 13);
            this.label5.TabIndex = 17;
            this.label5.Text = "Bridge Number";
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(804, 527);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 0;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(885, 527);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 1;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // groupBoxProjectInfo
            // 
            this.groupBoxProjectInfo.Controls.Add(this.textBoxRoadwayID);
            this.groupBoxProjectInfo.Controls.Add(this.label18);
            this.groupBoxProjectInfo.Controls.Add(this.label30);
            this.groupBoxProjectInfo.Controls.Add(this.label28);
            this.groupBoxProjectInfo.Controls.Add(this.label29);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxBottomCounty);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxTopCounty);
            this.groupBoxProjectInfo.Controls.Add(this.textBoxRoadNumber);
            this.groupBoxProjectInfo.Controls.Add(this.comboBoxMiddleCounty);
            this.groupBoxProjectInfo.Controls.Add(this.label20);
            this.groupBoxProjectInfo.Controls.Add(this.textBoxFinancialProjectId);
            this.groupBoxProjectInfo.Controls.Add(this.label26);
            this.groupBoxProjectInfo.Controls.Add(this.label27);
            this.groupBoxProjectInfo.Location = new System.Drawing.Point(514, 13);
            this.groupBoxProjectInfo.Name = "groupBoxProjectInfo";
            this.groupBoxProjectInfo.Size = new System.Drawing.Size(446, 187);
            this.groupBoxProjectInfo.TabIndex = 3;
            this.groupBoxProjectInfo.TabStop = false;
            this.groupBoxProjectInfo.Text = "Project Information";
            // 
            // textBoxRoadwayID
            // 
            this.textBoxRoadwayID.Location = new System.Drawing.Point(122, 69);
            this.textBoxRoadwayID.Name = "textBoxRoadwayID";
            this.textBoxRoadwayID.Size = new System.Drawing.Size(200, 20);
            this.textBoxRoadwayID.TabIndex = 2;
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(8, 76);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(66, 13);
            this.label18.TabIndex = 10;
            this.label18.Text = "Roadway ID";
            // 
            // label30
            // 
            this.label30.AutoSize = true;
            this.label30.Location = new System.Drawing.Point(77, 155);
            this.label30.Name = "label30";
            this.label30.Size = new System.Drawing.Size(40, 13);
            this.label30.TabIndex = 9;
            this.label30.Text = "Bottom";
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.Location = new System.Drawing.Point(91, 100);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(26, 13);
            this.label28.TabIndex = 6;
            this.label28.Text = "Top";
            // 
            // label29
            // 
            this.label29.AutoSize = true;
            this.label29.Location = new System.Drawing.Point(79, 128);
            this.label29.Name = "label29";
            this.label29.Size = new System.Drawing.Size(38, 13);
            this.label29.TabIndex = 7;
            this.label29.Text = "Middle";
            // 
            // comboBoxBottomCounty
            // 
            this.comboBoxBottomCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxBottomCounty.FormattingEnabled = true;
            this.comboBoxBottomCounty.Location = new System.Drawing.Point(123, 147);
            this.comboBoxBottomCounty.Name = "comboBoxBottomCounty";
            this.comboBoxBottomCounty.Size = new System.Drawing.Size(89, 21);
            this.comboBoxBottomCounty.TabIndex = 5;
            // 
            // comboBoxTopCounty
            // 
            this.comboBoxTopCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxTopCounty.FormattingEnabled = true;
            this.comboBoxTopCounty.Location = new System.Drawing.Point(123, 97);
            this.comboBoxTopCounty.Name = "comboBoxTopCounty";
            this.comboBoxTopCounty.Size = new System.Drawing.Size(89, 21);
            this.comboBoxTopCounty.TabIndex = 3;
            // 
            // textBoxRoadNumber
            // 
            this.textBoxRoadNumber.Location = new System.Drawing.Point(122, 45);
            this.textBoxRoadNumber.Name = "textBoxRoadNumber";
            this.textBoxRoadNumber.Size = new System.Drawing.Size(200, 20);
            this.textBoxRoadNumber.TabIndex = 1;
            // 
            // comboBoxMiddleCounty
            // 
            this.comboBoxMiddleCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxMiddleCounty.FormattingEnabled = true;
            this.comboBoxMiddleCounty.Location = new System.Drawing.Point(123, 122);
            this.comboBoxMiddleCounty.Name = "comboBoxMiddleCounty";
            this.comboBoxMiddleCounty.Size = new System.Drawing.Size(89, 21);
            this.comboBoxMiddleCounty.TabIndex = 4;
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(8, 53);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(73, 13);
            this.label20.TabIndex = 4;
            this.label20.Text = "Road Number";
            // 
            // textBoxFinancialProjectId
            // 
            this.textBoxFinancialProjectId.Location = new System.Drawing.Point(122, 19);
            this.textBoxFinancialProjectId.Name = "textBoxFinancialProjectId";
            this.textBoxFinancialProjectId.Size = new System.Drawing.Size(200, 20);
            this.textBoxFinancialProjectId.TabIndex = 0;
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.Location = new System.Drawing.Point(10, 103);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(40, 13);
            this.label26.TabIndex = 1;
            this.label26.Text = "County";
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.Location = new System.Drawing.Point(8, 27);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(97, 13);
            this.label27.TabIndex = 0;
            this.label27.Text = "Financial Project Id";
            // 
            // toolTip1
            // 
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 100;
            this.toolTip1.ReshowDelay = 100;
            // 
            // checkBox1
            // 
            this.checkBox1.AutoSize = true;
            this.checkBox1.Location = new System.Drawing.Point(127, 155);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(15, 14);
            this.checkBox1.TabIndex = 9;
            this.checkBox1.UseVisualStyleBackColor = true;
            // 
            // label44
            // 
            this.label44.AutoSize = true;
            this.label44.Location = new System.Drawing.Point(10, 154);
            this.label44.Name = "label44";
            this.label44.Size = new System.Drawing.Size(86, 13);
            this.label44.TabIndex = 10;
            this.label44.Text = "Obsolete Sheet?";
            // 
            // FormSingleSheet
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(985, 567);
            this.Controls.Add(this.textBoxSheetTitleStructures);
            this.Controls.Add(this.groupBoxProjectInfo);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.groupBoxBridgeInfo);
            this.Controls.Add(this.groupBoxProfessionalInfo);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.textBoxPhone);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.textBoxFax);
            this.Controls.Add(this.label7);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormSingleSheet";
            this.Text = "Edit Single Sheet";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBoxProfessionalInfo.ResumeLayout(false);
            this.groupBoxProfessionalInfo.PerformLayout();
            this.groupBoxBridgeInfo.ResumeLayout(false);
            this.groupBoxBridgeInfo.PerformLayout();
            this.groupBoxProjectInfo.ResumeLayout(false);
            this.groupBoxProjectInfo.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBoxProfessionalInfo;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label labelCompanyStreet;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox groupBoxBridgeInfo;
        private System.Windows.Forms.Label label22;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        public TextBox textBoxSheetNumber;
        public TextBox textBoxSheetTitle;
        public TextBox textBoxFax;
        public TextBox textBoxPhone;
        public TextBox textBoxCity;
        public TextBox textBoxStreet;
        public TextBox textBoxCompanyName;
        public TextBox textBoxLicenseNumber;
        public TextBox textBoxProfessionalName;
        public TextBox textBoxBridgeDescription;
        public TextBox textBoxDesignCheckedByDate;
        public TextBox textBoxDesignByDate;
        public TextBox textBoxDrawingCheckedByDate;
        public TextBox textBoxDesignCheckedBy;
        public TextBox textBoxDesignBy;
        public TextBox textBoxDrawingCheckedBy;
        public TextBox textBoxDrawnBy;
        public TextBox textBoxBridgeNumber;
        public TextBox textBoxSheetTitleStructures;
        public TextBox textBoxFACNote;
        private System.Windows.Forms.Label label32;
        private Label label31;
        private Label label35;
        private Label label21;
        private Label label36;
        private Label label15;
        private Label label37;
        private Label label25;
        private Label label33;
        private Label label34;
        private Label label16;
        public TextBox textBoxDrawnByDate;
        private Label label19;
        private GroupBox groupBoxProjectInfo;
        private Label label30;
        private Label label28;
        private Label label29;
        public TextBox textBoxRoadNumber;
        private Label label20;
        public TextBox textBoxFinancialProjectId;
        private Label label26;
        private Label label27;
        public TextBox textBoxZip;
        private Label label24;
        public TextBox textBoxState;
        private Label label23;
        public ComboBox comboBoxProfessionalType;
        public ComboBox comboBoxBottomCounty;
        public ComboBox comboBoxTopCounty;
        public ComboBox comboBoxMiddleCounty;
        public ComboBox comboBoxProfessional;
        private Label label38;
        private ToolTip toolTip1;
        private Button buttonSelectProfessional;
        private Label label18;
        public TextBox textBoxRoadwayID;
        public TextBox textBoxSheetSequence;
        private Label label39;
        public TextBox textBoxSheetTitle_Bottom;
        private Label label41;
        public TextBox textBoxSheetTitle_Top;
        private Label label40;
        public TextBox textBoxBridgeDescriptionBottom;
        private Label label43;
        public TextBox textBoxBridgeDescriptionTop;
        private Label label42;
        private CheckBox checkBox1;
        private Label label44;
    }
}
