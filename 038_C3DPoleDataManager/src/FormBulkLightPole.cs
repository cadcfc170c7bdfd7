/*
 * Collects a bulk edit of light pole attributes in a modal dialog, where each attribute row pairs
 * a check box with a text box or combo box. The OK button's Click handler copies the text of every
 * checked row into a public string field and raises the matching public change flag. That button
 * also carries DialogResult.OK, so the handler finishes before ShowDialog returns and the caller
 * can read the flags and strings. Select All and Select None toggle every check box placed
 * directly on the form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C3DPoleDataManager
{
    public class FormBulkLightPole : Form
    {
        /// <summary>
        /// The combo boxes keep the default drop-down style, so a user can type text that is not in
        /// their lists; their Text, not SelectedItem, is what gets copied out.
        /// </summary>
        private ComboBox comboBoxVoltage;
        private ComboBox comboBoxCCT;
        private ComboBox comboBoxIESDistribution;
        private ComboBox comboBoxLuminaireType;
        private ComboBox comboBoxMountingHeight;
        private ComboBox comboBoxArmRise;
        private ComboBox comboBoxArmLength;
        private ComboBox comboBoxFoundationType;
        private CheckBox checkBoxLuminaireVoltage;
        private Label label21;
        private CheckBox checkBoxArmRise;
        private Label label20;
        private CheckBox checkBoxCircuitNumber;
        private CheckBox checkBoxLuminaireLoadCenter;
        private CheckBox checkBoxLuminaireWattage;
        private CheckBox checkBoxLuminaireTilt;
        private CheckBox checkBoxMountingHeight;
        private CheckBox checkBoxLuminareCCT;
        private CheckBox checkBoxIESDistribution;
        private CheckBox checkBoxLuminaireLumens;
        private CheckBox checkBoxLuminaireMakeModel;
        private CheckBox checkBoxLuminaireType;
        private CheckBox checkBoxNumberLuminaires;
        private CheckBox checkBoxArmLength;
        private CheckBox checkBoxFoundationType;
        private CheckBox checkBoxMaintainingAgency;
        private TextBox textBoxCircuitNumber;
        private Label label17;
        private TextBox textBoxLoadCenter;
        private Label label16;
        private TextBox textBoxLuminaireWattage;
        private Label label15;
        private TextBox textBoxLuminaireTilt;
        private Label label14;
        private Label label13;
        private Label label12;
        private Label label11;
        private TextBox textBoxLuminaireLumens;
        private Label label10;
        private TextBox textBoxLuminaireMakeModel;
        private Label label9;
        private Label label8;
        private TextBox textBoxNumberLuminaires;
        private Label label7;
        private Label label6;
        private Label label5;
        private Label label3;
        private Button Cancel;
        private Button buttonCommit;
        private TextBox textBoxMaintainingAgency;
        private Button buttonSelectNone;
        private Button buttonSelectAll;

        /// <summary>
        /// Nothing is ever added to this container, so it stays null, which Dispose checks for.
        /// </summary>
        private IContainer components = null;

        public FormBulkLightPole()
        {
            // Creates, places and wires every control; the public field initializers below have
            // already run by this point.
            InitializeComponent();
        }

        /// <summary>
        /// There is one change flag per attribute for the code that showed the dialog.
        /// buttonCommit_Click only ever sets a flag to true and nothing in this form clears one, so
        /// showing the same instance again keeps earlier true flags.
        /// </summary>
        public bool changePoleNumber = false;
        public bool changePoleOwner = false;
        public bool changeAlignment = false;
        public bool changeMaintainigAgency = false;
        public bool changePoleType = false;
        public bool changeFoundationType = false;
        public bool changeArmLength = false;
        public bool changeNumberLuminaires = false;
        public bool changeLuminaireType = false;
        public bool changeLuminaireMakeModel = false;
        public bool changeLuminaireLumens = false;
        public bool changeIESDistribution = false;
        public bool changeLuminaireCCT = false;
        public bool changeMountingHeight = false;
        public bool changeLuminaireTilt = false;
        public bool changeLuminaireWattage = false;
        public bool changeLoadCenterNumber = false;
        public bool changeCircuitNumber = false;
        public bool changePayitemNumber = false;
        public bool changeLuminaireVoltage = false;
        public bool changeArmRise = false;

        /// <summary>
        /// These values pair with the flags above. Each holds the raw control text without
        /// validation, so numbers stay strings and list picks keep their unit marks: choosing 10'
        /// for arm length stores the three characters 10'. A value counts only when its flag is
        /// true.
        /// </summary>
        public string poleNumber = "";
        public string poleOwner = "";
        public string alignment = "";
        public string maintainingAgency = "";
        public string poleType = "";
        public string foundationType = "";
        public string armLength = "";
        public string numberLuminaires = "";
        public string luminaireType = "";
        public string luminaireMakeModel = "";
        public string luminaireLumens = "";
        public string iESDistribution = "";
        public string luminaireCCT = "";
        public string mountingHeight = "";
        public string luminaireTilt = "";
        public string luminaireWattage = "";
        public string luminaireVoltage = "";
        public string luminaireLoadCenterNumber = "";
        public string luminaireCircuitNumber = "";
        public string payitemNumber = "";
        public string armRise = "";


        /// <summary>
        /// The attribute check boxes are all added straight to this.Controls in
        /// InitializeComponent, so this top-level loop reaches every one of them.
        /// </summary>
        private void buttonSelectAll_Click(object sender, EventArgs e)
        {
            foreach (var ctrl in this.Controls)
            {
                   // An exact type comparison, so a subclass of CheckBox would be skipped.
                   if (ctrl.GetType() == typeof(CheckBox))
                {
                    CheckBox myCheckBox = (CheckBox)ctrl;
                    myCheckBox.Checked = true;
                }
            }
        }

        /// <summary>
        /// This does the same as Select All in reverse; the text and combo values are left alone,
        /// so they are still copied if a box is checked again before OK.
        /// </summary>
        private void buttonSelectNone_Click(object sender, EventArgs e)
        {
            foreach (var ctrl in this.Controls)
            {
                if (ctrl.GetType() == typeof(CheckBox))
                {
                    CheckBox myCheckBox = (CheckBox)ctrl;
                    myCheckBox.Checked = false;
                }
            }
        }

        /// <summary>
        /// Each block stands alone. A checked row copies its control's Text even when it is empty,
        /// so checking a row and leaving it blank sets the flag with an empty value. Cancel has no
        /// handler, so cancelling leaves every flag and value unchanged.
        /// </summary>
        private void buttonCommit_Click(object sender, EventArgs e)
        {
            if (checkBoxMaintainingAgency.Checked)
            {
                changeMaintainigAgency = true;
                maintainingAgency = textBoxMaintainingAgency.Text;
            }
            if (checkBoxFoundationType.Checked)
            {
                changeFoundationType = true;
                foundationType = comboBoxFoundationType.Text;
            }
            if (checkBoxArmLength.Checked)
            {
                changeArmLength = true;
                armLength = comboBoxArmLength.Text;
            }
            if (checkBoxArmRise.Checked)
            {
                changeArmRise = true;
                armRise = comboBoxArmRise.Text;
            }
            if (checkBoxMountingHeight.Checked)
            {
                changeMountingHeight = true;
                mountingHeight = comboBoxMountingHeight.Text;
            }
            if (checkBoxNumberLuminaires.Checked)
            {
                changeNumberLuminaires = true;
                numberLuminaires = textBoxNumberLuminaires.Text;
            }
            if (checkBoxLuminaireType.Checked)
            {
                changeLuminaireType = true;
                luminaireType = comboBoxLuminaireType.Text;
            }
            if (checkBoxLuminaireMakeModel.Checked)
            {
                changeLuminaireMakeModel = true;
                luminaireMakeModel = textBoxLuminaireMakeModel.Text;
            }
            if (checkBoxLuminaireLumens.Checked)
            {
                changeLuminaireLumens = true;
                luminaireLumens = textBoxLuminaireLumens.Text;
            }
            if (checkBoxIESDistribution.Checked)
            {
                changeIESDistribution = true;
                iESDistribution = comboBoxIESDistribution.Text;
            }
            if (checkBoxLuminareCCT.Checked)
            {
                changeLuminaireCCT = true;
                luminaireCCT = comboBoxCCT.Text;
            }
            if (checkBoxLuminaireTilt.Checked)
            {
                changeLuminaireTilt = true;
                luminaireTilt = textBoxLuminaireTilt.Text;
            }

            if (checkBoxLuminaireWattage.Checked)
            {
                changeLuminaireWattage = true;
                luminaireWattage = textBoxLuminaireWattage.Text;
            }
            // The list offers 120, 240 and 480, but typed text is accepted exactly as entered.
            if (checkBoxLuminaireVoltage.Checked)
            {
                changeLuminaireVoltage = true;
                luminaireVoltage = comboBoxVoltage.Text;
            }
            if (checkBoxLuminaireLoadCenter.Checked)
            {
                changeLoadCenterNumber = true;
                luminaireLoadCenterNumber = textBoxLoadCenter.Text;
            }
            if (checkBoxCircuitNumber.Checked)
            {
                changeCircuitNumber = true;
                luminaireCircuitNumber = textBoxCircuitNumber.Text;
            }
        }

        /// <summary>
        /// The container is disposed only on an explicit Dispose, not from a finalizer; Form's own
        /// Dispose then releases the child controls.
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
        /// Creates each control, fills the combo lists, sets positions and tab order, hooks the
        /// three Click handlers and adds everything directly to the form's Controls, which the
        /// select loops rely on. Layout is suspended during setup so the form is laid out once at
        /// the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.comboBoxVoltage = new ComboBox();
            this.comboBoxCCT = new ComboBox();
            this.comboBoxIESDistribution = new ComboBox();
            this.comboBoxLuminaireType = new ComboBox();
            this.comboBoxMountingHeight = new ComboBox();
            this.comboBoxArmRise = new ComboBox();
            this.comboBoxArmLength = new ComboBox();
            this.comboBoxFoundationType = new ComboBox();
            this.checkBoxLuminaireVoltage = new CheckBox();
            this.label21 = new Label();
            this.checkBoxArmRise = new CheckBox();
            this.label20 = new Label();
            this.checkBoxCircuitNumber = new CheckBox();
            this.checkBoxLuminaireLoadCenter = new CheckBox();
            this.checkBoxLuminaireWattage = new CheckBox();
            this.checkBoxLuminaireTilt = new CheckBox();
            this.checkBoxMountingHeight = new CheckBox();
            this.checkBoxLuminareCCT = new CheckBox();
            this.checkBoxIESDistribution = new CheckBox();
            this.checkBoxLuminaireLumens = new CheckBox();
            this.checkBoxLuminaireMakeModel = new CheckBox();
            this.checkBoxLuminaireType = new CheckBox();
            this.checkBoxNumberLuminaires = new CheckBox();
            this.checkBoxArmLength = new CheckBox();
            this.checkBoxFoundationType = new CheckBox();
            this.checkBoxMaintainingAgency = new CheckBox();
            this.textBoxCircuitNumber = new TextBox();
            this.label17 = new Label();
            this.textBoxLoadCenter = new TextBox();
            this.label16 = new Label();
            this.textBoxLuminaireWattage = new TextBox();
            this.label15 = new Label();
            this.textBoxLuminaireTilt = new TextBox();
            this.label14 = new Label();
            this.label13 = new Label();
            this.label12 = new Label();
            this.label11 = new Label();
            this.textBoxLuminaireLumens = new TextBox();
            this.label10 = new Label();
            this.textBoxLuminaireMakeModel = new TextBox();
            this.label9 = new Label();
            this.label8 = new Label();
            this.textBoxNumberLuminaires = new TextBox();
            this.label7 = new Label();
            this.label6 = new Label();
            this.label5 = new Label();
            this.label3 = new Label();
            this.Cancel = new Button();
            this.buttonCommit = new Button();
            this.textBoxMaintainingAgency = new TextBox();
            this.buttonSelectNone = new Button();
            this.buttonSelectAll = new Button();
            this.SuspendLayout();
            // 
            // comboBoxVoltage
            // 
            this.comboBoxVoltage.FormattingEnabled = true;
            this.comboBoxVoltage.Items.AddRange(new object[] {
            "120",
            "240",
            "480"});
            this.comboBoxVoltage.Location = new Point(148, 319);
            this.comboBoxVoltage.Name = "comboBoxVoltage";
            this.comboBoxVoltage.Size = new Size(121, 21);
            this.comboBoxVoltage.TabIndex = 120;
            // 
            // comboBoxCCT
            // 
            this.comboBoxCCT.FormattingEnabled = true;
            this.comboBoxCCT.Items.AddRange(new object[] {
            "2200",
            "2700",
            "3000",
            "4000",
            "5000",
            "Wildlife"});
            this.comboBoxCCT.Location = new Point(148, 242);
            this.comboBoxCCT.Name = "comboBoxCCT";
            this.comboBoxCCT.Size = new Size(121, 21);
            this.comboBoxCCT.TabIndex = 119;
            // 
            // comboBoxIESDistribution
            // 
            this.comboBoxIESDistribution.FormattingEnabled = true;
            this.comboBoxIESDistribution.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5"});
            this.comboBoxIESDistribution.Location = new Point(148, 217);
            this.comboBoxIESDistribution.Name = "comboBoxIESDistribution";
            this.comboBoxIESDistribution.Size = new Size(121, 21);
            this.comboBoxIESDistribution.TabIndex = 118;
            // 
            // comboBoxLuminaireType
            // 
            this.comboBoxLuminaireType.FormattingEnabled = true;
            this.comboBoxLuminaireType.Items.AddRange(new object[] {
            "Conventional",
            "HighMast",
            "Underdeck",
            "Wildlife",
            "Sign"});
            this.comboBoxLuminaireType.Location = new Point(148, 142);
            this.comboBoxLuminaireType.Name = "comboBoxLuminaireType";
            this.comboBoxLuminaireType.Size = new Size(121, 21);
            this.comboBoxLuminaireType.TabIndex = 117;
            // 
            // comboBoxMountingHeight
            // 
            this.comboBoxMountingHeight.FormattingEnabled = true;
            this.comboBoxMountingHeight.Items.AddRange(new object[] {
            "20'",
            "25'",
            "30'",
            "35'",
            "40'",
            "45'",
            "50'"});
            this.comboBoxMountingHeight.Location = new Point(147, 92);
            this.comboBoxMountingHeight.Name = "comboBoxMountingHeight";
            this.comboBoxMountingHeight.Size = new Size(121, 21);
            this.comboBoxMountingHeight.TabIndex = 116;
            // 
            // comboBoxArmRise
            // 
            this.comboBoxArmRise.FormattingEnabled = true;
            this.comboBoxArmRise.Items.AddRange(new object[] {
            "0'",
            "3'",
            "5'-6\"",
            "15'"});
            this.comboBoxArmRise.Location = new Point(146, 67);
            this.comboBoxArmRise.Name = "comboBoxArmRise";
            this.comboBoxArmRise.Size = new Size(121, 21);
            this.comboBoxArmRise.TabIndex = 115;
            // 
            // comboBoxArmLength
            // 
            this.comboBoxArmLength.FormattingEnabled = true;
            this.comboBoxArmLength.Items.AddRange(new object[] {
            "0'",
            "8'",
            "10'",
            "12'",
            "15'",
            "16'"});
            this.comboBoxArmLength.Location = new Point(146, 42);
            this.comboBoxArmLength.Name = "comboBoxArmLength";
            this.comboBoxArmLength.Size = new Size(121, 21);
            this.comboBoxArmLength.TabIndex = 114;
            // 
            // comboBoxFoundationType
            // 
            this.comboBoxFoundationType.FormattingEnabled = true;
            this.comboBoxFoundationType.Items.AddRange(new object[] {
            "Shaft",
            "Spread Footing",
            "Barrier-SpreadFoot",
            "Barrier-Cylindrical",
            "Barrier-BridgeDeck",
            "PedestalMount",
            "ProjectSpecific"});
            this.comboBoxFoundationType.Location = new Point(146, 17);
            this.comboBoxFoundationType.Name = "comboBoxFoundationType";
            this.comboBoxFoundationType.Size = new Size(121, 21);
            this.comboBoxFoundationType.TabIndex = 113;
            // 
            // checkBoxLuminaireVoltage
            // 
            this.checkBoxLuminaireVoltage.AutoSize = true;
            this.checkBoxLuminaireVoltage.Location = new Point(11, 324);
            this.checkBoxLuminaireVoltage.Name = "checkBoxLuminaireVoltage";
            this.checkBoxLuminaireVoltage.Size = new Size(15, 14);
            this.checkBoxLuminaireVoltage.TabIndex = 111;
            this.checkBoxLuminaireVoltage.UseVisualStyleBackColor = true;
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new Point(34, 325);
            this.label21.Name = "label21";
            this.label21.Size = new Size(91, 13);
            this.label21.TabIndex = 112;
            this.label21.Text = "Luminaire Voltage";
            // 
            // checkBoxArmRise
            // 
            this.checkBoxArmRise.AutoSize = true;
            this.checkBoxArmRise.Location = new Point(13, 74);
            this.checkBoxArmRise.Name = "checkBoxArmRise";
            this.checkBoxArmRise.Size = new Size(15, 14);
            this.checkBoxArmRise.TabIndex = 109;
            this.checkBoxArmRise.UseVisualStyleBackColor = true;
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new Point(34, 75);
            this.label20.Name = "label20";
            this.label20.Size = new Size(49, 13);
            this.label20.TabIndex = 110;
            this.label20.Text = "Arm Rise";
            // 
            // checkBoxCircuitNumber
            // 
            this.checkBoxCircuitNumber.AutoSize = true;
            this.checkBoxCircuitNumber.Location = new Point(11, 371);
            this.checkBoxCircuitNumber.Name = "checkBoxCircuitNumber";
            this.checkBoxCircuitNumber.Size = new Size(15, 14);
            this.checkBoxCircuitNumber.TabIndex = 107;
            this.checkBoxCircuitNumber.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireLoadCenter
            // 
            this.checkBoxLuminaireLoadCenter.AutoSize = true;
            this.checkBoxLuminaireLoadCenter.Location = new Point(11, 350);
            this.checkBoxLuminaireLoadCenter.Name = "checkBoxLuminaireLoadCenter";
            this.checkBoxLuminaireLoadCenter.Size = new Size(15, 14);
            this.checkBoxLuminaireLoadCenter.TabIndex = 103;
            this.checkBoxLuminaireLoadCenter.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireWattage
            // 
            this.checkBoxLuminaireWattage.AutoSize = true;
            this.checkBoxLuminaireWattage.Location = new Point(11, 300);
            this.checkBoxLuminaireWattage.Name = "checkBoxLuminaireWattage";
            this.checkBoxLuminaireWattage.Size = new Size(15, 14);
            this.checkBoxLuminaireWattage.TabIndex = 100;
            this.checkBoxLuminaireWattage.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireTilt
            // 
            this.checkBoxLuminaireTilt.AutoSize = true;
            this.checkBoxLuminaireTilt.Location = new Point(11, 275);
            this.checkBoxLuminaireTilt.Name = "checkBoxLuminaireTilt";
            this.checkBoxLuminaireTilt.Size = new Size(15, 14);
            this.checkBoxLuminaireTilt.TabIndex = 98;
            this.checkBoxLuminaireTilt.UseVisualStyleBackColor = true;
            // 
            // checkBoxMountingHeight
            // 
            this.checkBoxMountingHeight.AutoSize = true;
            this.checkBoxMountingHeight.Location = new Point(11, 102);
            this.checkBoxMountingHeight.Name = "checkBoxMountingHeight";
            this.checkBoxMountingHeight.Size = new Size(15, 14);
            this.checkBoxMountingHeight.TabIndex = 95;
            this.checkBoxMountingHeight.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminareCCT
            // 
            this.checkBoxLuminareCCT.AutoSize = true;
            this.checkBoxLuminareCCT.Location = new Point(11, 250);
            this.checkBoxLuminareCCT.Name = "checkBoxLuminareCCT";
            this.checkBoxLuminareCCT.Size = new Size(15, 14);
            this.checkBoxLuminareCCT.TabIndex = 93;
            this.checkBoxLuminareCCT.UseVisualStyleBackColor = true;
            // 
            // checkBoxIESDistribution
            // 
            this.checkBoxIESDistribution.AutoSize = true;
            this.checkBoxIESDistribution.Location = new Point(11, 225);
            this.checkBoxIESDistribution.Name = "checkBoxIESDistribution";
            this.checkBoxIESDistribution.Size = new Size(15, 14);
            this.checkBoxIESDistribution.TabIndex = 91;
            this.checkBoxIESDistribution.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireLumens
            // 
            this.checkBoxLuminaireLumens.AutoSize = true;
            this.checkBoxLuminaireLumens.Location = new Point(11, 204);
            this.checkBoxLuminaireLumens.Name = "checkBoxLuminaireLumens";
            this.checkBoxLuminaireLumens.Size = new Size(15, 14);
            this.checkBoxLuminaireLumens.TabIndex = 89;
            this.checkBoxLuminaireLumens.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireMakeModel
            // 
            this.checkBoxLuminaireMakeModel.AutoSize = true;
            this.checkBoxLuminaireMakeModel.Location = new Point(11, 178);
            this.checkBoxLuminaireMakeModel.Name = "checkBoxLuminaireMakeModel";
            this.checkBoxLuminaireMakeModel.Size = new Size(15, 14);
            this.checkBoxLuminaireMakeModel.TabIndex = 86;
            this.checkBoxLuminaireMakeModel.UseVisualStyleBackColor = true;
            // 
            // checkBoxLuminaireType
            // 
            this.checkBoxLuminaireType.AutoSize = true;
            this.checkBoxLuminaireType.Location = new Point(11, 153);
            this.checkBoxLuminaireType.Name = "checkBoxLuminaireType";
            this.checkBoxLuminaireType.Size = new Size(15, 14);
            this.checkBoxLuminaireType.TabIndex = 84;
            this.checkBoxLuminaireType.UseVisualStyleBackColor = true;
            // 
            // checkBoxNumberLuminaires
            // 
            this.checkBoxNumberLuminaires.AutoSize = true;
            this.checkBoxNumberLuminaires.Location = new Point(11, 127);
            this.checkBoxNumberLuminaires.Name = "checkBoxNumberLuminaires";
            this.checkBoxNumberLuminaires.Size = new Size(15, 14);
            this.checkBoxNumberLuminaires.TabIndex = 81;
            this.checkBoxNumberLuminaires.UseVisualStyleBackColor = true;
            // 
            // checkBoxArmLength
            // 
            this.checkBoxArmLength.AutoSize = true;
            this.checkBoxArmLength.Location = new Point(13, 46);
            this.checkBoxArmLength.Name = "checkBoxArmLength";
            this.checkBoxArmLength.Size = new Size(15, 14);
            this.checkBoxArmLength.TabIndex = 79;
            this.checkBoxArmLength.UseVisualStyleBackColor = true;
            // 
            // checkBoxFoundationType
            // 
            this.checkBoxFoundationType.AutoSize = true;
            this.checkBoxFoundationType.Location = new Point(13, 25);
            this.checkBoxFoundationType.Name = "checkBoxFoundationType";
            this.checkBoxFoundationType.Size = new Size(15, 14);
            this.checkBoxFoundationType.TabIndex = 77;
            this.checkBoxFoundationType.UseVisualStyleBackColor = true;
            // 
            // checkBoxMaintainingAgency
            // 
            this.checkBoxMaintainingAgency.AutoSize = true;
            this.checkBoxMaintainingAgency.Location = new Point(13, 400);
            this.checkBoxMaintainingAgency.Name = "checkBoxMaintainingAgency";
            this.checkBoxMaintainingAgency.Size = new Size(15, 14);
            this.checkBoxMaintainingAgency.TabIndex = 74;
            this.checkBoxMaintainingAgency.UseVisualStyleBackColor = true;
            // 
            // textBoxCircuitNumber
            // 
            this.textBoxCircuitNumber.Location = new Point(148, 369);
            this.textBoxCircuitNumber.Name = "textBoxCircuitNumber";
            this.textBoxCircuitNumber.Size = new Size(122, 20);
            this.textBoxCircuitNumber.TabIndex = 108;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new Point(34, 376);
            this.label17.Name = "label17";
            this.label17.Size = new Size(46, 13);
            this.label17.TabIndex = 106;
            this.label17.Text = "Circuit #";
            // 
            // textBoxLoadCenter
            // 
            this.textBoxLoadCenter.Location = new Point(147, 343);
            this.textBoxLoadCenter.Name = "textBoxLoadCenter";
            this.textBoxLoadCenter.Size = new Size(122, 20);
            this.textBoxLoadCenter.TabIndex = 105;
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new Point(34, 351);
            this.label16.Name = "label16";
            this.label16.Size = new Size(75, 13);
            this.label16.TabIndex = 104;
            this.label16.Text = "Load Center #";
            // 
            // textBoxLuminaireWattage
            // 
            this.textBoxLuminaireWattage.Location = new Point(147, 293);
            this.textBoxLuminaireWattage.Name = "textBoxLuminaireWattage";
            this.textBoxLuminaireWattage.Size = new Size(122, 20);
            this.textBoxLuminaireWattage.TabIndex = 102;
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new Point(34, 300);
            this.label15.Name = "label15";
            this.label15.Size = new Size(96, 13);
            this.label15.TabIndex = 101;
            this.label15.Text = "Luminaire Wattage";
            // 
            // textBoxLuminaireTilt
            // 
            this.textBoxLuminaireTilt.Location = new Point(147, 268);
            this.textBoxLuminaireTilt.Name = "textBoxLuminaireTilt";
            this.textBoxLuminaireTilt.Size = new Size(122, 20);
            this.textBoxLuminaireTilt.TabIndex = 99;
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new Point(34, 275);
            this.label14.Name = "label14";
            this.label14.Size = new Size(48, 13);
            this.label14.TabIndex = 97;
            this.label14.Text = "Tilt (deg)";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new Point(34, 100);
            this.label13.Name = "label13";
            this.label13.Size = new Size(85, 13);
            this.label13.TabIndex = 96;
            this.label13.Text = "Mounting Height";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new Point(34, 250);
            this.label12.Name = "label12";
            this.label12.Size = new Size(44, 13);
            this.label12.TabIndex = 94;
            this.label12.Text = "CCT (K)";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new Point(34, 225);
            this.label11.Name = "label11";
            this.label11.Size = new Size(79, 13);
            this.label11.TabIndex = 92;
            this.label11.Text = "IES Distribution";
            // 
            // textBoxLuminaireLumens
            // 
            this.textBoxLuminaireLumens.Location = new Point(147, 193);
            this.textBoxLuminaireLumens.Name = "textBoxLuminaireLumens";
            this.textBoxLuminaireLumens.Size = new Size(122, 20);
            this.textBoxLuminaireLumens.TabIndex = 90;
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new Point(34, 200);
            this.label10.Name = "label10";
            this.label10.Size = new Size(44, 13);
            this.label10.TabIndex = 88;
            this.label10.Text = "Lumens";
            // 
            // textBoxLuminaireMakeModel
            // 
            this.textBoxLuminaireMakeModel.Location = new Point(147, 168);
            this.textBoxLuminaireMakeModel.Name = "textBoxLuminaireMakeModel";
            this.textBoxLuminaireMakeModel.Size = new Size(122, 20);
            this.textBoxLuminaireMakeModel.TabIndex = 87;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new Point(34, 175);
            this.label9.Name = "label9";
            this.label9.Size = new Size(68, 13);
            this.label9.TabIndex = 85;
            this.label9.Text = "Make/Model";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new Point(34, 150);
            this.label8.Name = "label8";
            this.label8.Size = new Size(79, 13);
            this.label8.TabIndex = 83;
            this.label8.Text = "Luminaire Type";
            // 
            // textBoxNumberLuminaires
            // 
            this.textBoxNumberLuminaires.Location = new Point(147, 118);
            this.textBoxNumberLuminaires.Name = "textBoxNumberLuminaires";
            this.textBoxNumberLuminaires.Size = new Size(122, 20);
            this.textBoxNumberLuminaires.TabIndex = 82;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new Point(34, 125);
            this.label7.Name = "label7";
            this.label7.Size = new Size(65, 13);
            this.label7.TabIndex = 80;
            this.label7.Text = "# Luminares";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new Point(34, 50);
            this.label6.Name = "label6";
            this.label6.Size = new Size(61, 13);
            this.label6.TabIndex = 78;
            this.label6.Text = "Arm Length";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(34, 25);
            this.label5.Name = "label5";
            this.label5.Size = new Size(87, 13);
            this.label5.TabIndex = 76;
            this.label5.Text = "Foundation Type";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(34, 399);
            this.label3.Name = "label3";
            this.label3.Size = new Size(100, 13);
            this.label3.TabIndex = 73;
            this.label3.Text = "Maintaining Agency";
            // 
            // Cancel
            // 
            this.Cancel.Anchor = AnchorStyles.None;
            this.Cancel.DialogResult = DialogResult.Cancel;
            this.Cancel.Location = new Point(196, 472);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new Size(75, 23);
            this.Cancel.TabIndex = 125;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            // 
            // buttonCommit
            // 
            this.buttonCommit.Anchor = AnchorStyles.None;
            this.buttonCommit.DialogResult = DialogResult.OK;
            this.buttonCommit.Location = new Point(115, 472);
            this.buttonCommit.Name = "buttonCommit";
            this.buttonCommit.Size = new Size(75, 23);
            this.buttonCommit.TabIndex = 124;
            this.buttonCommit.Text = "OK";
            this.buttonCommit.UseVisualStyleBackColor = true;
            this.buttonCommit.Click += new EventHandler(this.buttonCommit_Click);
            // 
            // textBoxMaintainingAgency
            // 
            this.textBoxMaintainingAgency.Anchor = AnchorStyles.None;
            this.textBoxMaintainingAgency.Location = new Point(146, 396);
            this.textBoxMaintainingAgency.Name = "textBoxMaintainingAgency";
            this.textBoxMaintainingAgency.Size = new Size(122, 20);
            this.textBoxMaintainingAgency.TabIndex = 123;
            // 
            // buttonSelectNone
            // 
            this.buttonSelectNone.Location = new Point(93, 432);
            this.buttonSelectNone.Name = "buttonSelectNone";
            this.buttonSelectNone.Size = new Size(75, 25);
            this.buttonSelectNone.TabIndex = 127;
            this.buttonSelectNone.Text = "Select None";
            this.buttonSelectNone.UseVisualStyleBackColor = true;
            this.buttonSelectNone.Click += new EventHandler(this.buttonSelectNone_Click);
            // 
            // buttonSelectAll
            // 
            this.buttonSelectAll.Location = new Point(13, 432);
            this.buttonSelectAll.Name = "buttonSelectAll";
            this.buttonSelectAll.Size = new Size(75, 25);
            this.buttonSelectAll.TabIndex = 126;
            this.buttonSelectAll.Text = "Select All";
            this.buttonSelectAll.UseVisualStyleBackColor = true;
            this.buttonSelectAll.Click += new EventHandler(this.buttonSelectAll_Click);
            // 
            // FormBulkLightPole
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(283, 507);
            this.Controls.Add(this.buttonSelectNone);
            this.Controls.Add(this.buttonSelectAll);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.buttonCommit);
            this.Controls.Add(this.textBoxMaintainingAgency);
            this.Controls.Add(this.comboBoxVoltage);
            this.Controls.Add(this.comboBoxCCT);
            this.Controls.Add(this.comboBoxIESDistribution);
            this.Controls.Add(this.comboBoxLuminaireType);
            this.Controls.Add(this.comboBoxMountingHeight);
            this.Controls.Add(this.comboBoxArmRise);
            this.Controls.Add(this.comboBoxArmLength);
            this.Controls.Add(this.comboBoxFoundationType);
            this.Controls.Add(this.checkBoxLuminaireVoltage);
            this.Controls.Add(this.label21);
            this.Controls.Add(this.checkBoxArmRise);
            this.Controls.Add(this.label20);
            this.Controls.Add(this.checkBoxCircuitNumber);
            this.Controls.Add(this.checkBoxLuminaireLoadCenter);
            this.Controls.Add(this.checkBoxLuminaireWattage);
            this.Controls.Add(this.checkBoxLuminaireTilt);
            this.Controls.Add(this.checkBoxMountingHeight);
            this.Controls.Add(this.checkBoxLuminareCCT);
            this.Controls.Add(this.checkBoxIESDistribution);
            this.Controls.Add(this.checkBoxLuminaireLumens);
            this.Controls.Add(this.checkBoxLuminaireMakeModel);
            this.Controls.Add(this.checkBoxLuminaireType);
            this.Controls.Add(this.checkBoxNumberLuminaires);
            this.Controls.Add(this.checkBoxArmLength);
            this.Controls.Add(this.checkBoxFoundationType);
            this.Controls.Add(this.checkBoxMaintainingAgency);
            this.Controls.Add(this.textBoxCircuitNumber);
            this.Controls.Add(this.label17);
            this.Controls.Add(this.textBoxLoadCenter);
            this.Controls.Add(this.label16);
            this.Controls.Add(this.textBoxLuminaireWattage);
            this.Controls.Add(this.label15);
            this.Controls.Add(this.textBoxLuminaireTilt);
            this.Controls.Add(this.label14);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.textBoxLuminaireLumens);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.textBoxLuminaireMakeModel);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.textBoxNumberLuminaires);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label3);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormBulkLightPole";
            this.Text = "Bulk Light Pole Data";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
