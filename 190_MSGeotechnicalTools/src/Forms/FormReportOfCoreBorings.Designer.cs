namespace MSGeotechnicalTools.Forms
{
    partial class FormReportOfCoreBorings
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.labelSheetSize = new System.Windows.Forms.Label();
            this.comboBoxSheetSize = new System.Windows.Forms.ComboBox();
            this.labelScale = new System.Windows.Forms.Label();
            this.comboBoxScaleList = new System.Windows.Forms.ComboBox();
            this.labelNumberOfBorings = new System.Windows.Forms.Label();
            this.textBoxNumberOfBorings = new System.Windows.Forms.TextBox();
            this.labelYScale = new System.Windows.Forms.Label();
            this.textBoxYScale = new System.Windows.Forms.TextBox();
            this.labelPatternAdjust = new System.Windows.Forms.Label();
            this.textBoxPatternAdjust = new System.Windows.Forms.TextBox();
            this.labelFilename = new System.Windows.Forms.Label();
            this.textBoxFilename = new System.Windows.Forms.TextBox();
            this.checkBoxSuppressLabLabels = new System.Windows.Forms.CheckBox();
            this.checkBoxReduceLabTextSize = new System.Windows.Forms.CheckBox();
            this.radioButtonStructures = new System.Windows.Forms.RadioButton();
            this.radioButtonRoadway = new System.Windows.Forms.RadioButton();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.labelSheetSize.AutoSize = true;
            this.labelSheetSize.Location = new System.Drawing.Point(12, 15);
            this.labelSheetSize.Name = "labelSheetSize";
            this.labelSheetSize.Text = "Sheet size";
            this.comboBoxSheetSize.Location = new System.Drawing.Point(160, 12);
            this.comboBoxSheetSize.Name = "comboBoxSheetSize";
            this.comboBoxSheetSize.Size = new System.Drawing.Size(150, 21);
            this.comboBoxSheetSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labelScale.AutoSize = true;
            this.labelScale.Location = new System.Drawing.Point(12, 45);
            this.labelScale.Name = "labelScale";
            this.labelScale.Text = "Scale";
            this.comboBoxScaleList.Location = new System.Drawing.Point(160, 42);
            this.comboBoxScaleList.Name = "comboBoxScaleList";
            this.comboBoxScaleList.Size = new System.Drawing.Size(150, 21);
            this.comboBoxScaleList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.labelNumberOfBorings.AutoSize = true;
            this.labelNumberOfBorings.Location = new System.Drawing.Point(12, 75);
            this.labelNumberOfBorings.Name = "labelNumberOfBorings";
            this.labelNumberOfBorings.Text = "Borings per sheet";
            this.textBoxNumberOfBorings.Location = new System.Drawing.Point(160, 72);
            this.textBoxNumberOfBorings.Name = "textBoxNumberOfBorings";
            this.textBoxNumberOfBorings.Size = new System.Drawing.Size(150, 21);
            this.labelYScale.AutoSize = true;
            this.labelYScale.Location = new System.Drawing.Point(12, 105);
            this.labelYScale.Name = "labelYScale";
            this.labelYScale.Text = "Vertical exaggeration (%)";
            this.textBoxYScale.Location = new System.Drawing.Point(160, 102);
            this.textBoxYScale.Name = "textBoxYScale";
            this.textBoxYScale.Size = new System.Drawing.Size(150, 21);
            this.labelPatternAdjust.AutoSize = true;
            this.labelPatternAdjust.Location = new System.Drawing.Point(12, 135);
            this.labelPatternAdjust.Name = "labelPatternAdjust";
            this.labelPatternAdjust.Text = "Pattern density";
            this.textBoxPatternAdjust.Location = new System.Drawing.Point(160, 132);
            this.textBoxPatternAdjust.Name = "textBoxPatternAdjust";
            this.textBoxPatternAdjust.Size = new System.Drawing.Size(150, 21);
            this.labelFilename.AutoSize = true;
            this.labelFilename.Location = new System.Drawing.Point(12, 165);
            this.labelFilename.Name = "labelFilename";
            this.labelFilename.Text = "Borehole XML file";
            this.textBoxFilename.Location = new System.Drawing.Point(160, 162);
            this.textBoxFilename.Name = "textBoxFilename";
            this.textBoxFilename.Size = new System.Drawing.Size(300, 21);
            this.checkBoxSuppressLabLabels.AutoSize = true;
            this.checkBoxSuppressLabLabels.Location = new System.Drawing.Point(12, 192);
            this.checkBoxSuppressLabLabels.Name = "checkBoxSuppressLabLabels";
            this.checkBoxSuppressLabLabels.Text = "Suppress lab test labels";
            this.checkBoxReduceLabTextSize.AutoSize = true;
            this.checkBoxReduceLabTextSize.Location = new System.Drawing.Point(240, 192);
            this.checkBoxReduceLabTextSize.Name = "checkBoxReduceLabTextSize";
            this.checkBoxReduceLabTextSize.Text = "Reduce lab test text size";
            this.radioButtonStructures.AutoSize = true;
            this.radioButtonStructures.Location = new System.Drawing.Point(12, 222);
            this.radioButtonStructures.Name = "radioButtonStructures";
            this.radioButtonStructures.Text = "Structures";
            this.radioButtonRoadway.AutoSize = true;
            this.radioButtonRoadway.Location = new System.Drawing.Point(240, 222);
            this.radioButtonRoadway.Name = "radioButtonRoadway";
            this.radioButtonRoadway.Text = "Roadway";
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(300, 252);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.Text = "OK";
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(385, 252);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.Text = "Cancel";
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(480, 292);
            this.Controls.Add(this.labelSheetSize);
            this.Controls.Add(this.labelScale);
            this.Controls.Add(this.labelNumberOfBorings);
            this.Controls.Add(this.labelYScale);
            this.Controls.Add(this.labelPatternAdjust);
            this.Controls.Add(this.labelFilename);
            this.Controls.Add(this.comboBoxSheetSize);
            this.Controls.Add(this.comboBoxScaleList);
            this.Controls.Add(this.textBoxNumberOfBorings);
            this.Controls.Add(this.textBoxYScale);
            this.Controls.Add(this.textBoxPatternAdjust);
            this.Controls.Add(this.textBoxFilename);
            this.Controls.Add(this.checkBoxSuppressLabLabels);
            this.Controls.Add(this.checkBoxReduceLabTextSize);
            this.Controls.Add(this.radioButtonStructures);
            this.Controls.Add(this.radioButtonRoadway);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormReportOfCoreBorings";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Report of Core Borings";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label labelSheetSize;
        public System.Windows.Forms.ComboBox comboBoxSheetSize;
        private System.Windows.Forms.Label labelScale;
        public System.Windows.Forms.ComboBox comboBoxScaleList;
        private System.Windows.Forms.Label labelNumberOfBorings;
        public System.Windows.Forms.TextBox textBoxNumberOfBorings;
        private System.Windows.Forms.Label labelYScale;
        public System.Windows.Forms.TextBox textBoxYScale;
        private System.Windows.Forms.Label labelPatternAdjust;
        public System.Windows.Forms.TextBox textBoxPatternAdjust;
        private System.Windows.Forms.Label labelFilename;
        public System.Windows.Forms.TextBox textBoxFilename;
        public System.Windows.Forms.CheckBox checkBoxSuppressLabLabels;
        public System.Windows.Forms.CheckBox checkBoxReduceLabTextSize;
        public System.Windows.Forms.RadioButton radioButtonStructures;
        public System.Windows.Forms.RadioButton radioButtonRoadway;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
    }
}
