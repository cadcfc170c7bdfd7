/*
 * Dialog that reads a new sheet number prefix and hands it to the application's renumbering logic.
 * OK passes the textbox text to ApplySheetsPrefix and closes the form only when that call
 * succeeds. Cancel closes without changes. Each activation tells the application that a child form
 * is active, and closing tells it the child form has gone. The constructor also takes the
 * navigator data set, its data view and its grid from the main form.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
	/// <summary>
	/// Dialog for changing the sheet number prefix of the selected sheets.
	/// </summary>
	internal class RenumberingEditSheetsPrefix : System.Windows.Forms.Form
	{
        private Application App;
        /// <summary>
        /// Ensures InitializeForm runs only on the first activation, not on every later one.
        /// </summary>
        private bool FormInitialized = false;

        private DataSet ds;
        private DataView dv;
        private DataGrid dg;

        private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtInstructions;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox txtNewPrefix;
		private System.Windows.Forms.GroupBox groupBox1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		internal RenumberingEditSheetsPrefix(Application app)
		{
            App = app;
			InitializeComponent();
            ds = App.NavigatorDataSet;
            // The cast requires the navigator grid's DataSource to be a DataView at construction
            // time, or the constructor throws.
            dv = (DataView)App.MainForm.NavigatorView.dataGrid1.DataSource;
            dg = App.MainForm.NavigatorView.dataGrid1;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RenumberingEditSheetsPrefix));
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.txtInstructions = new System.Windows.Forms.TextBox();
            this.txtNewPrefix = new System.Windows.Forms.TextBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOK.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOK.Location = new System.Drawing.Point(77, 123);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(86, 27);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "&OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(177, 123);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(86, 27);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(20, 79);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(160, 14);
            this.label2.TabIndex = 6;
            this.label2.Text = "New Sheet Number Prefix:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.BottomRight;
            // 
            // txtInstructions
            // 
            this.txtInstructions.Location = new System.Drawing.Point(13, 14);
            this.txtInstructions.Multiline = true;
            this.txtInstructions.Name = "txtInstructions";
            this.txtInstructions.ReadOnly = true;
            this.txtInstructions.Size = new System.Drawing.Size(300, 42);
            this.txtInstructions.TabIndex = 7;
            this.txtInstructions.Text = "All selected sheets will have any existing sheet number prefix changed to the pre" +
                "fix specified below.";
            // 
            // txtNewPrefix
            // 
            this.txtNewPrefix.Location = new System.Drawing.Point(204, 76);
            this.txtNewPrefix.Name = "txtNewPrefix";
            this.txtNewPrefix.Size = new System.Drawing.Size(80, 20);
            this.txtNewPrefix.TabIndex = 0;
            this.txtNewPrefix.Text = "";
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBox1.Location = new System.Drawing.Point(12, 112);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(320, 4);
            this.groupBox1.TabIndex = 15;
            this.groupBox1.TabStop = false;
            // 
            // RenumberingEditSheetsPrefix
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(342, 164);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.txtNewPrefix);
            this.Controls.Add(this.txtInstructions);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(-1000, -1000);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RenumberingEditSheetsPrefix";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Modify Sheet Prefixes";
            this.Click += new System.EventHandler(this.InsertSheets_Click);
            this.Load += new System.EventHandler(this.InsertSheets_Load);
            this.Closed += new System.EventHandler(this.InsertSheets_Closed);
            this.Activated += new System.EventHandler(this.InsertSheets_Activated);
            this.ResumeLayout(false);

        }
		#endregion

        private void LoadForm()
        {
            RefreshInterface();
        }

        private void InitializeForm()
        {
        }

        private void RefreshInterface()
        {
        }

        /// <summary>
        /// The prefix text is passed as typed, including an empty string. The renumbering code
        /// decides whether it is valid.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            //all selected sheets will have any existing sheet number prefix changed to the value specified
            if (App.Renumbering.ApplySheetsPrefix(this.txtNewPrefix.Text))
            {
                // If ApplySheetsPrefix returns false the dialog stays open, so the user can
                // correct the prefix.
                this.Close();
            }
        }

        private void InsertSheets_Enter(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }

        private void numUpDnIncrement_Enter(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }

        private void InsertSheets_Click(object sender, System.EventArgs e)
        {
            RefreshInterface();
        }
      
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // Cancel is also the form's CancelButton with DialogResult.Cancel, so pressing Escape
            // ends the dialog the same way.
            this.Close();
        }

        private void InsertSheets_Load(object sender, System.EventArgs e)
        {
            LoadForm();
        }

        /// <summary>
        /// Activated fires every time the form regains focus. The application is notified each
        /// time, but one-time setup runs only once.
        /// </summary>
        private void InsertSheets_Activated(object sender, System.EventArgs e)
        {
            if (!FormInitialized)
            {
                FormInitialized = true;
                InitializeForm();
            }
            App.ChildFormActivated();
        }

        private void InsertSheets_Closed(object sender, System.EventArgs e)
        {
            // Pairs with ChildFormActivated: each close reports back to the application.
            App.ChildFormClosed();
        }
    }
}
