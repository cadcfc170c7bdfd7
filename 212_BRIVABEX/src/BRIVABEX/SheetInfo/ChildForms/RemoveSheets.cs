/*
 * Removes the gaps that unused placeholders leave in sheet numbering within one prefix. On load,
 * "All sheets" is checked and the prefix box is filled from the sheet number of the navigator's
 * current row. OK requires that row to have a sheet number, then passes the prefix and a start
 * number to App.Renumbering and closes. The start number is 1 for all sheets, or the spinner value
 * (1 to 10000) otherwise.
 */
using System;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
	internal class RemoveSheets : System.Windows.Forms.Form
	{
		private Application App;

		private System.Windows.Forms.TextBox txtInstructions;
		private System.Windows.Forms.NumericUpDown numericUpDown1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.RadioButton radioFromSheetNum;
		private System.Windows.Forms.RadioButton radioAllSheets;
		private System.Windows.Forms.TextBox txtPrefix;
		
		private System.ComponentModel.Container components = null;

		internal RemoveSheets(Application app)
		{
			InitializeComponent();
			this.App = app;
		}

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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RemoveSheets));
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.txtInstructions = new System.Windows.Forms.TextBox();
			this.txtPrefix = new System.Windows.Forms.TextBox();
			this.numericUpDown1 = new System.Windows.Forms.NumericUpDown();
			this.label1 = new System.Windows.Forms.Label();
			this.radioFromSheetNum = new System.Windows.Forms.RadioButton();
			this.radioAllSheets = new System.Windows.Forms.RadioButton();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDown1)).BeginInit();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(48, 200);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(107, 27);
			this.btnOK.TabIndex = 0;
			this.btnOK.Text = "&OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(176, 200);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(107, 27);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// txtInstructions
			// 
			this.txtInstructions.Location = new System.Drawing.Point(8, 9);
			this.txtInstructions.Multiline = true;
			this.txtInstructions.Name = "txtInstructions";
			this.txtInstructions.ReadOnly = true;
			this.txtInstructions.Size = new System.Drawing.Size(321, 79);
			this.txtInstructions.TabIndex = 2;
			this.txtInstructions.Text = "Renumber sheets within the selected range by removing gaps created by unused placeholders.  To do this select either the \'All sheets in prefix\' option to remove all spaces in the numbering for the prefix, or the \'Starting with Sheet\' option to remove only the spaces above the starting number.";
			this.txtInstructions.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			// 
			// txtPrefix
			// 
			this.txtPrefix.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
			this.txtPrefix.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.txtPrefix.Location = new System.Drawing.Point(224, 104);
			this.txtPrefix.Name = "txtPrefix";
			this.txtPrefix.Size = new System.Drawing.Size(56, 21);
			this.txtPrefix.TabIndex = 3;
			this.txtPrefix.Text = "";
			// 
			// numericUpDown1
			// 
			this.numericUpDown1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.numericUpDown1.Location = new System.Drawing.Point(224, 158);
			this.numericUpDown1.Maximum = new System.Decimal(new int[] {
                                                                           10000,
                                                                           0,
                                                                           0,
                                                                           0});
			this.numericUpDown1.Minimum = new System.Decimal(new int[] {
                                                                       1,
                                                                       0,
                                                                       0,
                                                                       0});
			this.numericUpDown1.Name = "numericUpDown1";
			this.numericUpDown1.Size = new System.Drawing.Size(56, 21);
			this.numericUpDown1.TabIndex = 4;
			this.numericUpDown1.Value = new System.Decimal(new int[] {
                                                                     1,
                                                                     0,
                                                                     0,
                                                                     0});
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label1.Location = new System.Drawing.Point(47, 104);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(156, 20);
			this.label1.TabIndex = 5;
			this.label1.Text = "Prefix Group to Renumber";
			// 
			// radioFromSheetNum
			// 
			this.radioFromSheetNum.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.radioFromSheetNum.Location = new System.Drawing.Point(45, 160);
			this.radioFromSheetNum.Name = "radioFromSheetNum";
			this.radioFromSheetNum.Size = new System.Drawing.Size(171, 21);
			this.radioFromSheetNum.TabIndex = 11;
			this.radioFromSheetNum.Text = "Starting with Sheet No.";
			// 
			// radioAllSheets
			// 
			this.radioAllSheets.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.radioAllSheets.Location = new System.Drawing.Point(45, 136);
			this.radioAllSheets.Name = "radioAllSheets";
			this.radioAllSheets.Size = new System.Drawing.Size(171, 21);
			this.radioAllSheets.TabIndex = 10;
			this.radioAllSheets.Text = "All sheets in current prefix";
			this.radioAllSheets.CheckedChanged += new System.EventHandler(this.radioAllSheets_CheckedChanged);
			// 
			// RemoveSheets
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(338, 240);
			this.Controls.Add(this.radioFromSheetNum);
			this.Controls.Add(this.radioAllSheets);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.numericUpDown1);
			this.Controls.Add(this.txtPrefix);
			this.Controls.Add(this.txtInstructions);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Location = new System.Drawing.Point(-1000, -1000);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RemoveSheets";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Remove Sheet Placeholders";
			this.Load += new System.EventHandler(this.RemoveSheets_Load);
			this.Closed += new System.EventHandler(this.RemoveSheets_Closed);
			this.Activated += new System.EventHandler(this.RemoveSheets_Activated);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDown1)).EndInit();
			this.ResumeLayout(false);
		}

		#region EventHandlers
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void radioAllSheets_CheckedChanged(object sender, System.EventArgs e)
		{
			// The two radio buttons share one container and act as a group, so checking either one
			// also fires this handler; the spinner is only usable for the start-number option.
			if (this.radioAllSheets.Checked)
			{
				this.numericUpDown1.Enabled = false;
			}
			else
			{
				this.numericUpDown1.Enabled = true;
			}
		}

		private void RemoveSheets_Load(object sender, System.EventArgs e)
		{
			// Setting Checked raises CheckedChanged, which disables the spinner from the start.
			this.radioAllSheets.Checked = true;

			DataView view;
			view = (DataView)this.App.MainForm.NavigatorView.dataGrid1.DataSource;
			int row;
			row = this.App.MainForm.NavigatorView.dataGrid1.CurrentRowIndex;

			// The grid's row index goes through the DataView, which follows the grid's current
			// sort and filter, so the matching data row is read.
			string sheet_num = view[row].Row["SheetNumber"].ToString();
			string prefix = this.App.SheetInfo.GetSheetNumberPrefix(sheet_num);
			this.txtPrefix.Text = prefix.ToUpper();
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			DataView view;
			view = (DataView)this.App.MainForm.NavigatorView.dataGrid1.DataSource;
			int row;
			row = this.App.MainForm.NavigatorView.dataGrid1.CurrentRowIndex;

			string sheet_num = view[row].Row["SheetNumber"].ToString();
			sheet_num = sheet_num.Trim();
			// A blank or whitespace-only sheet number shows a warning and leaves the dialog open.
			if (sheet_num.Length <= 0)
			{
				this.App.ShowWarningBox("You must select a sheet with a defined sheet number.");
				return;
			}

			int start_num;
			start_num = 1;
			if (!this.radioAllSheets.Checked)
			{
				// Decimal to int; the spinner's limits keep this between 1 and 10000. With "All
				// sheets" checked it stays 1.
				start_num = (int) this.numericUpDown1.Value;
			}

			// The prefix comes from the text box, which the user may have edited, and not from the
			// current row. The box already upper-cases typed characters.
			string prefix = this.txtPrefix.Text.ToUpper();
			this.App.Renumbering.RemoveSheetPlaceholders(prefix, start_num);
			this.Close();
		}

		private void RemoveSheets_Activated(object sender, System.EventArgs e)
		{
			this.App.ChildFormActivated();
		}

		private void RemoveSheets_Closed(object sender, System.EventArgs e)
		{
			this.App.ChildFormClosed();
		}
		#endregion


	}
}
