/*
 * Lets the user edit the revision date, author and description of the sheet row currently selected
 * in the navigator. Load saves the navigator's current data view and row and the row's earlier
 * SelectedForRevision flag, then marks the row. It fills the boxes from the row if the row was
 * already flagged, otherwise from the navigator's last-used values, and falls back to today's
 * date. The buttons only set SaveChanges or ClearRevisionFlag and close. The Closed handler does
 * all the writing, and only while the main form's revision mode is on.
 */
namespace BRIVABEX.SheetInfo.ChildForms
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using BRIVABEX.Helpers;

    internal class RevisionDescriptionDialog : System.Windows.Forms.Form
    {
        internal RevisionDescriptionDialog(Application app)
        {
            //--- Host application ---
            App = app;

            //--- Required for Windows Form Designer support ---
            InitializeComponent();
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }


        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtDate = new System.Windows.Forms.TextBox();
            this.txtBy = new System.Windows.Forms.TextBox();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnClearRevisionFlag = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txtDate
            // 
            this.txtDate.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtDate.Location = new System.Drawing.Point(12, 32);
            this.txtDate.Name = "txtDate";
            this.txtDate.Size = new System.Drawing.Size(80, 20);
            this.txtDate.TabIndex = 5;
            this.txtDate.Text = "";
            // 
            // txtBy
            // 
            this.txtBy.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtBy.Location = new System.Drawing.Point(100, 32);
            this.txtBy.Name = "txtBy";
            this.txtBy.Size = new System.Drawing.Size(64, 20);
            this.txtBy.TabIndex = 0;
            this.txtBy.Text = "";
            // 
            // txtDescription
            // 
            this.txtDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
            this.txtDescription.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtDescription.Location = new System.Drawing.Point(172, 32);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(300, 20);
            this.txtDescription.TabIndex = 1;
            this.txtDescription.Text = "";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(40, 16);
            this.label1.TabIndex = 3;
            this.label1.Text = "Date";
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(100, 16);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(40, 16);
            this.label3.TabIndex = 5;
            this.label3.Text = "By";
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(172, 16);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(100, 16);
            this.label4.TabIndex = 6;
            this.label4.Text = "Description";
            // 
            // btnSave
            // 
            this.btnSave.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.btnSave.Location = new System.Drawing.Point(312, 80);
            this.btnSave.Name = "btnSave";
            this.btnSave.TabIndex = 3;
            this.btnSave.Text = "&Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(396, 80);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Location = new System.Drawing.Point(0, 64);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(496, 3);
            this.groupBox1.TabIndex = 9;
            this.groupBox1.TabStop = false;
            // 
            // btnClearRevisionFlag
            // 
            this.btnClearRevisionFlag.Location = new System.Drawing.Point(12, 80);
            this.btnClearRevisionFlag.Name = "btnClearRevisionFlag";
            this.btnClearRevisionFlag.Size = new System.Drawing.Size(140, 23);
            this.btnClearRevisionFlag.TabIndex = 2;
            this.btnClearRevisionFlag.Text = "Clear &Revision Flag";
            this.btnClearRevisionFlag.Click += new System.EventHandler(this.btnClearRevisionFlag_Click);
            // 
            // RevisionDescriptionDialog
            // 
            this.AcceptButton = this.btnSave;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(484, 110);
            this.Controls.Add(this.btnClearRevisionFlag);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.txtBy);
            this.Controls.Add(this.txtDate);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Location = new System.Drawing.Point(-1000, -1000);
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(700, 140);
            this.MinimizeBox = false;
            this.Name = "RevisionDescriptionDialog";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Revision Block Text";
            this.Closed += new System.EventHandler(this.RevisionDescriptionDialog_Closed);
            this.Activated += new System.EventHandler(this.RevisionDescriptionDialog_Activated);
            this.Load += new System.EventHandler(this.RevisionDescriptionDialog_Load);
            this.ResumeLayout(false);

		}
		#endregion

		#region "Event handlers"
		/// <summary>
		/// The row is touched only in revision mode; outside it, the row keeps whatever flag Load
		/// set.
		/// </summary>
		private void RevisionDescriptionDialog_Closed(object sender, System.EventArgs e)
		{
			//--- Tell host application that the child form has been closed ---
			App.ChildFormClosed();

			//--- Update the selected sheet record if revision mode is on ---
			if (App.MainForm.RevisionMode)
			{
				// Save is checked before clear. Load resets both flags to false, so closing by
				// Escape, Cancel or the title bar falls through to the restore branch.
				if (SaveChanges)
				{
					// The text boxes use CharacterCasing.Upper, so these values are already upper
					// case.
					CurrentDataView[CurrentRow].Row["SelectedForRevision"] = true;
					CurrentDataView[CurrentRow].Row["SheetRevisionDate"] = txtDate.Text;
					CurrentDataView[CurrentRow].Row["SheetRevisionBy"] = txtBy.Text;
					CurrentDataView[CurrentRow].Row["SheetRevisionDescription"] = txtDescription.Text;

					//--- Store the revision description ---
					App.MainForm.NavigatorView.LastRevisionDate = txtDate.Text;
					// These values prefill the dialog the next time it opens on a row that is not
					// yet flagged.
					App.MainForm.NavigatorView.LastRevisionBy = txtBy.Text;
					App.MainForm.NavigatorView.LastRevisionDescription = txtDescription.Text;
					return;
				}
				else if (ClearRevisionFlag)
				{
					// Clearing unflags the row and blanks its three fields, but leaves the
					// navigator's last-used values unchanged.
					CurrentDataView[CurrentRow].Row["SelectedForRevision"] = false;
					CurrentDataView[CurrentRow].Row["SheetRevisionDate"] = "";
					CurrentDataView[CurrentRow].Row["SheetRevisionBy"] = "";
					CurrentDataView[CurrentRow].Row["SheetRevisionDescription"] = "";
				}
				else
				{
					//--- Restore the revision selection ---
					CurrentDataView[CurrentRow].Row["SelectedForRevision"] = RevisionChecked;
				}
			}
		}

		private void btnClearRevisionFlag_Click(object sender, System.EventArgs e)
		{
			// The Closed handler reads this flag and performs the actual clear.
			ClearRevisionFlag = true;
			Close();
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			SaveChanges = true;
			Close();
		}


		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void RevisionDescriptionDialog_Activated(object sender, System.EventArgs e)
		{
			App.ChildFormActivated();
		}

		/// <summary>
		/// The view and row are captured once, so Closed writes to this row even if the navigator's
		/// selection changes while the dialog is open.
		/// </summary>
		private void RevisionDescriptionDialog_Load(object sender, EventArgs e) {
			//--- Store the current data view and row ---
			CurrentDataView = App.MainForm.NavigatorView.CurrentDataView;
			CurrentRow = App.MainForm.NavigatorView.CurrentRow;

			//--- Load the form with the current revision block info ---
			RevisionChecked = false;
			try {
				// If the column text is not "True" or "False", Parse throws. RevisionChecked then
				// stays false and the row is not marked. On success the row is marked immediately,
				// and Closed puts the earlier value back on cancel.
				RevisionChecked = bool.Parse(CurrentDataView[CurrentRow].Row["SelectedForRevision"].ToString());
				CurrentDataView[CurrentRow].Row["SelectedForRevision"] = true;
			}
			catch {}

			if (RevisionChecked)
            {
                txtDate.Text = CurrentDataView[CurrentRow].Row["SheetRevisionDate"].ToString();
				txtBy.Text = CurrentDataView[CurrentRow].Row["SheetRevisionBy"].ToString();
				txtDescription.Text = CurrentDataView[CurrentRow].Row["SheetRevisionDescription"].ToString();
			} else {
				txtDate.Text = App.MainForm.NavigatorView.LastRevisionDate;
				txtBy.Text = App.MainForm.NavigatorView.LastRevisionBy;
				txtDescription.Text = App.MainForm.NavigatorView.LastRevisionDescription;
			}

			// A blank or whitespace-only date, from the row or from the last-used values, is
			// replaced with today's date in MM/dd/yy form.
			if (txtDate.Text.Trim().Length <= 0) {
				string current_date = "";
				try { current_date = System.DateTime.Now.ToString("MM/dd/yy"); }
				catch { current_date = ""; }
				txtDate.Text = current_date;
			}

			SaveChanges = false;
			ClearRevisionFlag = false;
		}
		#endregion

		#region Variables
		/// <summary>
		/// Stays -1 until Load copies the navigator's current row.
		/// </summary>
		int CurrentRow = -1;
		#endregion

		#region Declarations
		private Application App;
		private bool RevisionChecked;
		private bool SaveChanges;
		private bool ClearRevisionFlag;
		private System.Data.DataView CurrentDataView; 
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox txtDate;
		private System.Windows.Forms.TextBox txtBy;
		private System.Windows.Forms.TextBox txtDescription;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnClearRevisionFlag;
		private System.ComponentModel.Container components;
		#endregion
	}
}
