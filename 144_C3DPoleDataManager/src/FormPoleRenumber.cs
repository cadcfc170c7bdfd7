using System;
using System.Windows.Forms;

namespace PoleDataManager
{
    /// <summary>
    /// Asks for the numbering of the selected poles or load centers: start number, increment and
    /// prefix. The callers read the three boxes after OK; Cancel leaves the rows alone.
    /// </summary>
    public class FormPoleRenumber : Form
    {
        public TextBox textBoxStartNumber;
        public TextBox textBoxIncrement;
        public TextBox textBoxPoleNumberPrefix;
        private Label labelStartNumber;
        private Label labelIncrement;
        private Label labelPoleNumberPrefix;
        private Button buttonOK;
        private Button buttonCancel;

        public FormPoleRenumber()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.labelPoleNumberPrefix = new Label();
            this.textBoxPoleNumberPrefix = new TextBox();
            this.labelStartNumber = new Label();
            this.textBoxStartNumber = new TextBox();
            this.labelIncrement = new Label();
            this.textBoxIncrement = new TextBox();
            this.buttonOK = new Button();
            this.buttonCancel = new Button();
            this.SuspendLayout();
            this.labelPoleNumberPrefix.AutoSize = true;
            this.labelPoleNumberPrefix.Location = new System.Drawing.Point(12, 15);
            this.labelPoleNumberPrefix.Text = "Prefix:";
            this.textBoxPoleNumberPrefix.Location = new System.Drawing.Point(110, 12);
            this.textBoxPoleNumberPrefix.Size = new System.Drawing.Size(100, 20);
            this.textBoxPoleNumberPrefix.TabIndex = 0;
            this.labelStartNumber.AutoSize = true;
            this.labelStartNumber.Location = new System.Drawing.Point(12, 41);
            this.labelStartNumber.Text = "Start Number:";
            this.textBoxStartNumber.Location = new System.Drawing.Point(110, 38);
            this.textBoxStartNumber.Size = new System.Drawing.Size(100, 20);
            this.textBoxStartNumber.TabIndex = 1;
            this.textBoxStartNumber.Text = "1";
            this.labelIncrement.AutoSize = true;
            this.labelIncrement.Location = new System.Drawing.Point(12, 67);
            this.labelIncrement.Text = "Increment:";
            this.textBoxIncrement.Location = new System.Drawing.Point(110, 64);
            this.textBoxIncrement.Size = new System.Drawing.Size(100, 20);
            this.textBoxIncrement.TabIndex = 2;
            this.textBoxIncrement.Text = "1";
            this.buttonOK.DialogResult = DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(54, 96);
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 3;
            this.buttonOK.Text = "OK";
            this.buttonCancel.DialogResult = DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(135, 96);
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 4;
            this.buttonCancel.Text = "Cancel";
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(224, 131);
            this.Controls.AddRange(new Control[] { this.labelPoleNumberPrefix, this.textBoxPoleNumberPrefix, this.labelStartNumber,
                this.textBoxStartNumber, this.labelIncrement, this.textBoxIncrement, this.buttonOK, this.buttonCancel });
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormPoleRenumber";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Renumber";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
