/*
 * A dialog hosted in AutoCAD that collects inputs for drawing pay-item summary tables and passes
 * them to TableDrawingAutoCAD. Browsing an input XML fills the county and financial-number lists
 * from its header. Browsing a sheet-set DST file loads an SSMWrapper and fills the subset list.
 * The subset and layout choices are written straight into the shared Settings object. The load
 * button checks the inputs in a fixed order and requires a saved drawing, then builds a LabelSheet
 * from the controls and runs DrawTables while the form is disabled.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using TRNSport;
using ACSMCOMPONENTS24Lib;
using System.Collections.Generic;
using TRNSport_AutoCAD.AutoCAD_TableDrawing;

namespace TRNSport_AutoCAD
{
	public class  MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Set once in the constructor from the executing assembly. The folder path is where the
		/// settings XML is looked up.
		/// </summary>
		internal static string AssemblyLocation = "";
		internal static string AssemblyFolderPath = "";

		private System.Windows.Forms.ComboBox cboFinancialNumber;
		private StatusStrip statusStrip1;
		private ToolStripProgressBar toolStripProgressBar1;
		private ToolStripStatusLabel toolStripStatusLabel1;
		private System.Windows.Forms.CheckBox chkLabelSheet;
		private System.Windows.Forms.Button btnLoadSummary;
		private System.Windows.Forms.ComboBox cboCounty;
		private System.Windows.Forms.GroupBox grpLabelSheet;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label lblsheetnbr;
		private System.Windows.Forms.TextBox txtSheetNumber;
		private System.Windows.Forms.TextBox txtSheetTitle1;
		private Label label4;
		private Label lbleinputfile;
		private TextBox txtinputfile;
		private Button btnInputBrowse;
		private Label lblcounty;
		private Label lblfinancial;
		private ComboBox cboLayouts;
		private Button btnLoadSSMPath;
		private TextBox txtSSMPath;
		private ComboBox cboSubsets;
		private Label label1;
		private Label label3;
		private Label label5;

		

		/// <summary>
		/// Kept in the same order as the items in cboSubsets, so a combo index maps directly to an
		/// entry here.
		/// </summary>
		List<AcSmSubset> subsets = new List<AcSmSubset>();

		bool events_enabled = true;

		/// <summary>
		/// Shared mutable state: the DST, subset and layout handlers write into it, and the same
		/// instance is handed to TableDrawingAutoCAD.
		/// </summary>
		TRNSport.AutoCADSettings Settings = null;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public MainForm() 
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			AssemblyHelper ass = new AssemblyHelper();
			MainForm.AssemblyLocation = ass.GetAssembly().Location;
			System.IO.FileInfo fi = new System.IO.FileInfo(AssemblyLocation);
			AssemblyFolderPath = fi.DirectoryName;

			// The settings file must sit beside the plug-in assembly; its CountyList drives which
			// counties the form accepts.
			Settings = new AutoCADSettings(AssemblyFolderPath + "\\Peltelin.TRNSport.xml");

			this.Text = "PELTELIN TRNS*port " + BRIVABEX.Versioning.VersionInformation.FullVersion.Substring(15, 7);
			toolStripStatusLabel1.Text = "";
			
		}

		private void btninputbrowse_Click(object sender, EventArgs e)
		{
			string fileName = OpenFile(".xml");

			if (fileName == "")
				return;

			XmlDocument doc = new XmlDocument();

			try
			{
				doc.Load(fileName);

				// Both header fields may hold comma-separated lists, and each element becomes one
				// combo entry.
				string countyXML = XmlHelper.GetInnerText(doc, "/ItemsQuantityDataSet/HeaderInfo/CNTY1").Trim();
				string FinancialNumberXML = XmlHelper.GetInnerText(doc, "/ItemsQuantityDataSet/HeaderInfo/PCN").Trim();

				// These checks run before any combo is cleared. A file missing either field is
				// reported by the catch below and leaves the previous selections untouched.
				if (countyXML == "")
					throw new Exception("Selected XML document has no County specified.");

				if (FinancialNumberXML == "")
					throw new Exception("Selected XML document has no Financial Number specified.");

				string[] section = countyXML.Split(',');

				string[] fpNuberSection = FinancialNumberXML.Split(',');

					cboCounty.SelectedIndex = -1;
					cboCounty.Items.Clear();
					foreach (string fullCounty in section)
					{
						string county = fullCounty.Trim().ToUpper();
						// Rewrites the spelling without a period so it can match an entry in
						// Settings.CountyList. Counties that fail ValidateCounty are dropped
						// without notice.
						if (county == "ST JOHNS")
							county = "ST. JOHNS";
						if (county == "ST LUCIE")
							county = "ST. LUCIE";
						if (ValidateCounty(county))
							cboCounty.Items.Add(county);
					}

					// With exactly one candidate the choice is made for the user; otherwise the
					// selection stays empty.
					if (cboCounty.Items.Count == 1)
						cboCounty.SelectedIndex = 0;

					cboFinancialNumber.SelectedIndex = -1;
					cboFinancialNumber.Items.Clear();
					foreach (string institutFinNo in fpNuberSection)
					{
						string temp = institutFinNo.Trim();									
						// Format_FPI bumps this by one per inserted hyphen, but the result is not
						// used here.
						int dummy = temp.Length - 1;
						cboFinancialNumber.Items.Add(Format_FPI(temp, ref dummy));
					}
					if (cboFinancialNumber.Items.Count == 1)
						cboFinancialNumber.SelectedIndex = 0;

				// The path is stored only after the header parsed successfully.
				txtinputfile.Text = fileName;

				txtSheetTitle1.Text = "SUMMARY OF PAY ITEMS";
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "PELTELIN TRNS*port");
			}
		}

		/// <summary>
		/// Exact, case-sensitive match after upper-casing only the input, so list entries must
		/// already be upper case to match.
		/// </summary>
		bool ValidateCounty(string county)
		{
			foreach (string peltelinCounty in Settings.CountyList)
			{
				if (county.ToUpper() == peltelinCounty)
					return true;
			}
			return false;
		}
		private void btnLoadSummary_Click(object sender, System.EventArgs e)
		{
			// Cleared by the catch so the "Finished" message is suppressed after a failure.
			bool ret = true;
			try
			{
				if (txtinputfile.Text.Trim() == "")
				{
					MessageBox.Show("Input XML file not selected.", "PELTELIN TRNS*port");
					return;
				}

				if (!System.IO.File.Exists(txtinputfile.Text))
				{
					MessageBox.Show("Input XML file not found.", "PELTELIN TRNS*port");
					return;
				}

				// Sheet-set inputs are required only when sheets are being added. A blank sheet
				// number or title is given a default instead of being rejected.
				if (chkLabelSheet.Checked)
				{
					if (txtSSMPath.Text.Trim() == "")
					{
						MessageBox.Show("Sheet Set DST file not selected.", "PELTELIN TRNS*port");
						return;
					}

					if (!System.IO.File.Exists(txtSSMPath.Text))
					{
						MessageBox.Show("Sheet Set DST file not found.", "PELTELIN TRNS*port");
						return;
					}

					if (txtSheetNumber.Text.Trim() == "")
						txtSheetNumber.Text = "1";

					if (txtSheetTitle1.Text.Trim() == "")
						txtSheetTitle1.Text = "SUMMARY OF PAY ITEMS";

					if (cboSubsets.Text.Trim() == "")
					{
						MessageBox.Show("Sheet Subset not selected.", "PELTELIN TRNS*port");
						return;
					}

				}

					string county = cboCounty.Text.Trim();
					if (county == "")
					{
						MessageBox.Show("County not selected.", "PELTELIN TRNS*port");
						return;
					}

					string financialNumber = cboFinancialNumber.Text.Trim();
					if (financialNumber == "")
					{
						MessageBox.Show("Financial Number not selected.", "PELTELIN TRNS*port");
						return;
					}


				Autodesk.AutoCAD.ApplicationServices.Document doc =
					Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

				// DWGTITLED is 0 while the drawing has never been saved to a file.
				object o = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGTITLED");

				if (Convert.ToInt16(o) == 0)
				{
					MessageBox.Show("Drawing file is untitled and must be saved first.", "PELTELIN TRNS*port");
					return;
				}

				// The form is disabled and DoEvents is pumped so the progress bar shows before the
				// long synchronous DrawTables call blocks the UI thread.
				this.Enabled = false;
				btnLoadSummary.Visible = false;
				toolStripProgressBar1.Visible = true;
				System.Windows.Forms.Application.DoEvents();

					TableDrawingAutoCAD drawingTool = new TableDrawingAutoCAD(Settings);

					drawingTool.DrawTables(txtinputfile.Text, toolStripProgressBar1, toolStripStatusLabel1, GetSheetSettings(), county, financialNumber);
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "PELTELIN TRNS*port");
				ret = false;
			}

			// Runs whether or not drawing threw, so the form is always re-enabled. The earlier
			// early returns exit before the form is disabled, so they need no restore.
			try
			{
				toolStripProgressBar1.Value = 0;
				toolStripProgressBar1.Visible = false;
				btnLoadSummary.Visible = true;
				toolStripStatusLabel1.Text = "";

				this.Enabled = true;

				if (ret)
					MessageBox.Show("Finished loading Pay Items", "PELTELIN TRNS*port");
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "PELTELIN TRNS*port");
			}

		}


		/// <summary>
		/// Snapshots the current control values. NewSheetNumber is the parsed integer as text, so
		/// "A07" yields prefix "A" and "7".
		/// </summary>
		private LabelSheet GetSheetSettings()
		{
			LabelSheet ls = new LabelSheet();
			
			ls.County = cboCounty.Text;

			ls.FinancialNumber = cboFinancialNumber.Text;


			SplitPrefixAndNumber(ls);

			
			ls.SheetTitle = txtSheetTitle1.Text.Trim();
			ls.LabelSheetChecked = chkLabelSheet.Checked;
			ls.NewSheetNumber = ls.SheetNumber.ToString();

			return ls;
		}

		/// <summary>
		/// Accepts "dst" or ".dst". Either yields the filter "dst files (*.dst)|*.dst|All files
		/// (*.*)|*.*". Returns "" when the dialog is cancelled.
		/// </summary>
		private string OpenFile(string extension)
		{
			if (!extension.StartsWith("."))
				extension = "." + extension;
			string xfyp = extension.TrimStart('.');

			OpenFileDialog openFile1 = new OpenFileDialog();
			openFile1.Title = "Please select a " + extension + " file";
			openFile1.Filter = xfyp + " files (*" + extension + ")|*" + extension + "|All files (*.*)|*.*";

			DialogResult selctedFile = openFile1.ShowDialog();
			if (selctedFile == DialogResult.OK || selctedFile == DialogResult.Yes)
				return openFile1.FileName;
			return "";
		}
		#region Format_FPI
		/// <summary>
		/// Strips every '-' and space, then rebuilds the value with a hyphen before digit positions
		/// 6, 7 and 9, keeping at most 11 characters. "12345678901" becomes "123456-7-89-01";
		/// inputs of six characters or fewer come back without hyphens. Any exception yields "".
		/// pos is clamped to zero if it ends negative.
		/// </summary>
		internal string Format_FPI(string inVal, ref int pos)
		{
			string retVal = "";
			try
			{
				string refStr = "";
				for (int i = 0; i < inVal.Length; i++)
				{
					if (inVal.Substring(i, 1) != "-" && inVal.Substring(i, 1) != " ")
						refStr += inVal.Substring(i, 1);
				}
				for (int i = 0; i < refStr.Length; i++)
				{
					if (i == 6 || i == 7 || i == 9)
					{
						pos++;
						retVal += "-";
					}
					// Stops before the twelfth character, so extra characters after the eleventh
					// are dropped.
					if (i > 10)
						break;
					retVal += refStr.Substring(i, 1);
				}
			}
			catch
			{
				retVal = "";
			}
			if (pos < 0)
			{
				pos = 0;
			}
			return retVal;
		}

		#endregion
		/// <summary>
		/// True only for the ASCII digits 0 through 9.
		/// </summary>
		private bool numerical(char tfn)
		{
			string numStr = "0123456789";
			for (int i = 0; i <= 9; i++)
			{
				if (numStr[i] == tfn)
					return true;
			}

			return false;

		}

		private void txtFinancialNumber_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Swallows every key except digits and backspace (char 8).
			if (!numerical(e.KeyChar) && e.KeyChar != 8)
				e.Handled = true;
		}

		private void txtSheetNumber_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (!numerical(e.KeyChar) && e.KeyChar != 8)
				e.Handled = true;
		}








		private void cboSheetNumber_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (!events_enabled)
				return;

			events_enabled = false;
			
			events_enabled = true;
		}

		private void txtSheetNoPrefix_TextChanged(object sender, System.EventArgs e)
		{
			if (!events_enabled)
				return;

			events_enabled = false;

			events_enabled = true;
		}

		private void txtSheetNoPrefix_Leave(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// The group starts disabled in the designer and follows the checkbox from then on.
		/// </summary>
		private void chkLabelSheet_CheckedChanged(object sender, System.EventArgs e)
		{
			grpLabelSheet.Enabled = chkLabelSheet.Checked;
		}

		/// <summary>
		/// A cancelled dialog returns "", which fails File.Exists, so nothing changes. A new sheet
		/// set replaces Settings.ssm_wrapper and clears SelectedSubset so a subset from the
		/// previous set is not carried over.
		/// </summary>
		private void btnLoadSSMPath_Click(object sender, EventArgs e)
		{
			string fileName = OpenFile("dst");

			if (!System.IO.File.Exists(fileName))
				return;

			txtSSMPath.Text = fileName;
			SSMWrapper m_ssmWrapper = new SSMWrapper();
			m_ssmWrapper.Load(fileName);
			Settings.ssm_wrapper = m_ssmWrapper;

			subsets.Clear();
			Settings.SelectedSubset = null;
			cboSubsets.Items.Clear();
			subsets = m_ssmWrapper.GetSubsets();
			foreach (AcSmSubset subset in this.subsets)
			{
				cboSubsets.Items.Add(subset.GetName());
			}
		}

		private void cboSubsets_SelectedIndexChanged(object sender, EventArgs e)
		{
			int index = cboSubsets.SelectedIndex;
			// Guards against -1, which occurs while the items are being cleared, and against any
			// index outside the subsets list.
			if ((index < 0) || (index > this.subsets.Count - 1) || (this.subsets.Count == 0))
				return;
			Settings.SelectedSubset = this.subsets[index];
		}

		/// <summary>
		/// Refills the combo with the names of the drawing's paper-space layouts.
		/// </summary>
		private void PopulateLayoutsCbo()
		{
			cboLayouts.Items.Clear();

			LayoutList layoutList = new LayoutList();

			List<Layout> layouts = layoutList.GetLayoutsPaperSpace();

			foreach (Layout layout in layouts)
			{
				cboLayouts.Items.Add(layout.LayoutName);
			}
		}
		
		private void cboLayouts_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (cboLayouts.SelectedItem.ToString() == "")
				return;
			Settings.template_name = cboLayouts.SelectedItem.ToString();
		}

		/// <summary>
		/// Re-read on every show so that layouts added while the form was hidden appear. The
		/// previously saved template_name is then reselected.
		/// </summary>
		private void MainForm_VisibleChanged(object sender, EventArgs e)
		{			
			if (!Visible)
				return;
			PopulateLayoutsCbo();
			cboLayouts.SelectedItem = Settings.template_name;
		}

		/// <summary>
		/// Scans backwards for the last non-digit, splitting a trailing number from its prefix.
		/// "A12" gives prefix "A" and number 12. "12" gives "" and 12. "AB" gives prefix "AB" and
		/// 1. Empty text gives "" and 1. The text box's MaxLength of 6 keeps the parsed number
		/// within int range.
		/// </summary>
		private void SplitPrefixAndNumber(LabelSheet sheet)
		{
			string payload = txtSheetNumber.Text.Trim();

			sheet.SheetPrefixAndNumber = payload;

			int end = -1;

			for (int i = payload.Length - 1; i >= 0; --i)
			{
				if (!char.IsNumber(payload[i]))
				{
					end = i;
					break;
				}
			}

			if (payload.Length == 0)
			{
				sheet.SheetNumberPrefix = "";
				sheet.SheetNumber = 1;
				return;
			}

			if (end == payload.Length - 1)
			{
				sheet.SheetNumberPrefix = payload;
				sheet.SheetNumber = 1;
				return;
			}

			if (end == -1)
			{
				sheet.SheetNumberPrefix = "";
				sheet.SheetNumber = int.Parse(payload);
			}
			else
			{
				sheet.SheetNumberPrefix = payload.Substring(0, end + 1);
				sheet.SheetNumber = int.Parse(payload.Substring(end + 1));
			}
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.cboFinancialNumber = new System.Windows.Forms.ComboBox();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripProgressBar1 = new System.Windows.Forms.ToolStripProgressBar();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.chkLabelSheet = new System.Windows.Forms.CheckBox();
            this.btnLoadSummary = new System.Windows.Forms.Button();
            this.cboCounty = new System.Windows.Forms.ComboBox();
            this.grpLabelSheet = new System.Windows.Forms.GroupBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cboSubsets = new System.Windows.Forms.ComboBox();
            this.txtSSMPath = new System.Windows.Forms.TextBox();
            this.btnLoadSSMPath = new System.Windows.Forms.Button();
            this.lblsheetnbr = new System.Windows.Forms.Label();
            this.txtSheetNumber = new System.Windows.Forms.TextBox();
            this.txtSheetTitle1 = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.lbleinputfile = new System.Windows.Forms.Label();
            this.txtinputfile = new System.Windows.Forms.TextBox();
            this.btnInputBrowse = new System.Windows.Forms.Button();
            this.lblcounty = new System.Windows.Forms.Label();
            this.lblfinancial = new System.Windows.Forms.Label();
            this.cboLayouts = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.statusStrip1.SuspendLayout();
            this.grpLabelSheet.SuspendLayout();
            this.SuspendLayout();
            // 
            // cboFinancialNumber
            // 
            this.cboFinancialNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFinancialNumber.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cboFinancialNumber.FormattingEnabled = true;
            this.cboFinancialNumber.Location = new System.Drawing.Point(117, 76);
            this.cboFinancialNumber.Name = "cboFinancialNumber";
            this.cboFinancialNumber.Size = new System.Drawing.Size(162, 21);
            this.cboFinancialNumber.TabIndex = 3;
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar1,
            this.toolStripStatusLabel1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 359);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(493, 22);
            this.statusStrip1.TabIndex = 28;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripProgressBar1
            // 
            this.toolStripProgressBar1.Maximum = 10;
            this.toolStripProgressBar1.Name = "toolStripProgressBar1";
            this.toolStripProgressBar1.Size = new System.Drawing.Size(200, 16);
            this.toolStripProgressBar1.Step = 1;
            this.toolStripProgressBar1.Visible = false;
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(39, 17);
            this.toolStripStatusLabel1.Text = "Status";
            // 
            // chkLabelSheet
            // 
            this.chkLabelSheet.AutoSize = true;
            this.chkLabelSheet.Location = new System.Drawing.Point(37, 146);
            this.chkLabelSheet.Name = "chkLabelSheet";
            this.chkLabelSheet.Size = new System.Drawing.Size(143, 17);
            this.chkLabelSheet.TabIndex = 5;
            this.chkLabelSheet.Text = "Add Sheets to Sheet Set";
            this.chkLabelSheet.UseVisualStyleBackColor = true;
            this.chkLabelSheet.CheckedChanged += new System.EventHandler(this.chkLabelSheet_CheckedChanged);
            // 
            // btnLoadSummary
            // 
            this.btnLoadSummary.Location = new System.Drawing.Point(117, 314);
            this.btnLoadSummary.Name = "btnLoadSummary";
            this.btnLoadSummary.Size = new System.Drawing.Size(180, 28);
            this.btnLoadSummary.TabIndex = 7;
            this.btnLoadSummary.Text = "Load Summary of Pay Items";
            this.btnLoadSummary.UseVisualStyleBackColor = true;
            this.btnLoadSummary.Click += new System.EventHandler(this.btnLoadSummary_Click);
            // 
            // cboCounty
            // 
            this.cboCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCounty.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cboCounty.FormattingEnabled = true;
            this.cboCounty.Location = new System.Drawing.Point(117, 49);
            this.cboCounty.Name = "cboCounty";
            this.cboCounty.Size = new System.Drawing.Size(162, 21);
            this.cboCounty.TabIndex = 2;
            // 
            // grpLabelSheet
            // 
            this.grpLabelSheet.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpLabelSheet.Controls.Add(this.label5);
            this.grpLabelSheet.Controls.Add(this.label3);
            this.grpLabelSheet.Controls.Add(this.label2);
            this.grpLabelSheet.Controls.Add(this.cboSubsets);
            this.grpLabelSheet.Controls.Add(this.txtSSMPath);
            this.grpLabelSheet.Controls.Add(this.btnLoadSSMPath);
            this.grpLabelSheet.Controls.Add(this.lblsheetnbr);
            this.grpLabelSheet.Controls.Add(this.txtSheetNumber);
            this.grpLabelSheet.Controls.Add(this.txtSheetTitle1);
            this.grpLabelSheet.Enabled = false;
            this.grpLabelSheet.Location = new System.Drawing.Point(12, 149);
            this.grpLabelSheet.Name = "grpLabelSheet";
            this.grpLabelSheet.Size = new System.Drawing.Size(469, 151);
            this.grpLabelSheet.TabIndex = 6;
            this.grpLabelSheet.TabStop = false;
            this.grpLabelSheet.Text = "                                                         ";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(12, 62);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(88, 16);
            this.label5.TabIndex = 37;
            this.label5.Text = "Sheet Subset:";
            this.label5.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(12, 34);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(88, 16);
            this.label3.TabIndex = 36;
            this.label3.Text = "Sheet Set DST:";
            this.label3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(12, 93);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(88, 16);
            this.label2.TabIndex = 15;
            this.label2.Text = "Sheet Title:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // cboSubsets
            // 
            this.cboSubsets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSubsets.FormattingEnabled = true;
            this.cboSubsets.Location = new System.Drawing.Point(105, 59);
            this.cboSubsets.Name = "cboSubsets";
            this.cboSubsets.Size = new System.Drawing.Size(275, 21);
            this.cboSubsets.TabIndex = 2;
            this.cboSubsets.SelectedIndexChanged += new System.EventHandler(this.cboSubsets_SelectedIndexChanged);
            // 
            // txtSSMPath
            // 
            this.txtSSMPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtSSMPath.Location = new System.Drawing.Point(105, 31);
            this.txtSSMPath.Name = "txtSSMPath";
            this.txtSSMPath.Size = new System.Drawing.Size(275, 20);
            this.txtSSMPath.TabIndex = 0;
            // 
            // btnLoadSSMPath
            // 
            this.btnLoadSSMPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLoadSSMPath.Location = new System.Drawing.Point(385, 29);
            this.btnLoadSSMPath.Name = "btnLoadSSMPath";
            this.btnLoadSSMPath.Size = new System.Drawing.Size(75, 23);
            this.btnLoadSSMPath.TabIndex = 1;
            this.btnLoadSSMPath.Text = "Browse...";
            this.btnLoadSSMPath.UseVisualStyleBackColor = true;
            this.btnLoadSSMPath.Click += new System.EventHandler(this.btnLoadSSMPath_Click);
            // 
            // lblsheetnbr
            // 
            this.lblsheetnbr.Location = new System.Drawing.Point(105, 122);
            this.lblsheetnbr.Name = "lblsheetnbr";
            this.lblsheetnbr.Size = new System.Drawing.Size(213, 16);
            this.lblsheetnbr.TabIndex = 10;
            this.lblsheetnbr.Text = "Starting Sheet Number:";
            this.lblsheetnbr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtSheetNumber
            // 
            this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetNumber.Location = new System.Drawing.Point(324, 119);
            this.txtSheetNumber.MaxLength = 6;
            this.txtSheetNumber.Name = "txtSheetNumber";
            this.txtSheetNumber.Size = new System.Drawing.Size(56, 20);
            this.txtSheetNumber.TabIndex = 4;
            this.txtSheetNumber.Text = "1";
            // 
            // txtSheetTitle1
            // 
            this.txtSheetTitle1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetTitle1.Location = new System.Drawing.Point(105, 90);
            this.txtSheetTitle1.MaxLength = 30;
            this.txtSheetTitle1.Name = "txtSheetTitle1";
            this.txtSheetTitle1.Size = new System.Drawing.Size(275, 20);
            this.txtSheetTitle1.TabIndex = 3;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(13, 122);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(0, 13);
            this.label4.TabIndex = 25;
            // 
            // lbleinputfile
            // 
            this.lbleinputfile.AutoSize = true;
            this.lbleinputfile.Location = new System.Drawing.Point(59, 23);
            this.lbleinputfile.Name = "lbleinputfile";
            this.lbleinputfile.Size = new System.Drawing.Size(53, 13);
            this.lbleinputfile.TabIndex = 24;
            this.lbleinputfile.Text = "Input File:";
            this.lbleinputfile.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtinputfile
            // 
            this.txtinputfile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtinputfile.Location = new System.Drawing.Point(117, 20);
            this.txtinputfile.Name = "txtinputfile";
            this.txtinputfile.Size = new System.Drawing.Size(275, 20);
            this.txtinputfile.TabIndex = 0;
            // 
            // btnInputBrowse
            // 
            this.btnInputBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnInputBrowse.Location = new System.Drawing.Point(397, 18);
            this.btnInputBrowse.Name = "btnInputBrowse";
            this.btnInputBrowse.Size = new System.Drawing.Size(75, 23);
            this.btnInputBrowse.TabIndex = 1;
            this.btnInputBrowse.Text = "Browse...";
            this.btnInputBrowse.UseVisualStyleBackColor = true;
            this.btnInputBrowse.Click += new System.EventHandler(this.btninputbrowse_Click);
            // 
            // lblcounty
            // 
            this.lblcounty.Location = new System.Drawing.Point(12, 52);
            this.lblcounty.Name = "lblcounty";
            this.lblcounty.Size = new System.Drawing.Size(100, 16);
            this.lblcounty.TabIndex = 19;
            this.lblcounty.Text = "County:";
            this.lblcounty.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblfinancial
            // 
            this.lblfinancial.Location = new System.Drawing.Point(12, 79);
            this.lblfinancial.Name = "lblfinancial";
            this.lblfinancial.Size = new System.Drawing.Size(100, 16);
            this.lblfinancial.TabIndex = 21;
            this.lblfinancial.Text = "Financial Number:";
            this.lblfinancial.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // cboLayouts
            // 
            this.cboLayouts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLayouts.FormattingEnabled = true;
            this.cboLayouts.Location = new System.Drawing.Point(117, 103);
            this.cboLayouts.Name = "cboLayouts";
            this.cboLayouts.Size = new System.Drawing.Size(162, 21);
            this.cboLayouts.TabIndex = 4;
            this.cboLayouts.SelectedIndexChanged += new System.EventHandler(this.cboLayouts_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 106);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(100, 16);
            this.label1.TabIndex = 37;
            this.label1.Text = "Template Layout:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(493, 381);
            this.Controls.Add(this.chkLabelSheet);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cboLayouts);
            this.Controls.Add(this.cboFinancialNumber);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.btnLoadSummary);
            this.Controls.Add(this.cboCounty);
            this.Controls.Add(this.grpLabelSheet);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.lbleinputfile);
            this.Controls.Add(this.txtinputfile);
            this.Controls.Add(this.btnInputBrowse);
            this.Controls.Add(this.lblcounty);
            this.Controls.Add(this.lblfinancial);
            this.Name = "MainForm";
            this.Text = "PELTELIN TRNS*port 2.01.00";
            this.VisibleChanged += new System.EventHandler(this.MainForm_VisibleChanged);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.grpLabelSheet.ResumeLayout(false);
            this.grpLabelSheet.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
	}
}
