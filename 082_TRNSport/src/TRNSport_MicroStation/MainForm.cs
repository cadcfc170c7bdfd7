/*
 * Shows a dockable MicroStation form that takes an item-quantity XML file, a county, a financial
 * number and optional label-sheet details, then passes them to TableDrawingMicrostation to draw
 * pay item tables in the active design file. ShowForm builds the single instance kept in
 * s_current, loads MicrostationSettings from an XML file in AssemblyFolderPath, and docks the form
 * as a floating panel; CloseForm and the FormClosed handler clear that instance. Browsing for an
 * XML file fills the county list, checked against Settings.CountyList, and the financial number
 * list, reformatted by Format_FPI. The sheet-prefix combo and text box update each other, and
 * events_enabled keeps their handlers from re-entering each other.
 */
using TRNSport;
using TRNSport_MicroStation;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.ComponentModel;
using System.IO;
using System.Drawing;
using BRIVABEX.Helpers;
using BRIVABEX.Versioning;

namespace TRNSport_Microstation
{
    /// <summary>
    /// This class defines a form that includes the UI that is displayed in the dockable control.
    /// </summary>
    public class MainForm : Bentley.MicroStation.WinForms.Adapter
    {
        internal static string AssemblyLocation = "";
        /// <summary>
        /// ShowForm appends the settings file name to this folder; this class never assigns it, so
        /// it must be set before ShowForm runs.
        /// </summary>
        internal static string AssemblyFolderPath = "";
        /// <summary>
        /// Shared by every instance: ShowForm creates it, ValidateCounty reads its CountyList, and
        /// btnLoadSummary_Click passes it to the table drawer.
        /// </summary>
        internal static MicrostationSettings Settings = null;

        /// <summary>
        /// Window wrapper returned by DockPanel; CloseForm closes the panel through this object.
        /// </summary>
        Bentley.Windowing.WindowContent m_windowContent;
        private Bentley.MicroStation.AddIn m_addIn;
        /// <summary>
        /// The one live form; while it is non-null, ShowForm returns without building another.
        /// </summary>
        private static MainForm s_current;

        /// <summary>
        /// Form height as it stood right after InitializeComponent in the add-in constructor.
        /// </summary>
        private int  saved_height;
        /// <summary>
        /// False while one of the two sheet-prefix handlers is changing the other control, so the
        /// change it causes is ignored instead of bouncing back.
        /// </summary>
        private bool events_enabled = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="MainForm"/> class.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
            // Selecting index 0 ("Roadway") raises SelectedIndexChanged, which clears the prefix
            // box; only this constructor does this.
            cboSheetNumber.SelectedIndex = 0;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MainForm"/> class.
        /// </summary>
        public MainForm(Bentley.MicroStation.AddIn addIn)
        {
            m_addIn = addIn;
            InitializeComponent();
            // On close, this handler closes the debug log and clears s_current so ShowForm can
            // open the form again.
            base.FormClosed += new System.Windows.Forms.FormClosedEventHandler(MainForm_FormClosed);
            saved_height = base.Height;
            // Clears the designer's placeholder "Status" text.
            toolStripStatusLabel1.Text = "";

            string p = TRNSport_MicroStation.AddInMain.ComApp.ActiveDesignFile.FullName;
            // The debug log sits beside the design file with ".debug" added, so plan.dgn gives
            // plan.dgn.debug.
            string d = p + ".debug";

            // Debug mode starts only when the configuration variable expands to exactly "1"; any
            // other value, including an undefined one, leaves logging off.
            string debug = TRNSport_MicroStation.AddInMain.ComApp.ActiveWorkspace.ExpandConfigurationVariable("$(DEBUG_TRNSPORT)");
            if (debug == "1")
            { 
                string s = "TRNS*port is running in debug mode.\nTo turn off debugging undefine DEBUG_TRNSPORT.";
                s += "\n\nDebugging output file: \n" + d;
                
                MessageBox.Show(this,s,"TRNS*port");

                // Opens the debug output that MainForm_FormClosed later closes through
                // Logging.CloseDocument.
                Logging.CreateDocument(d);

            }
        }

        /// <summary>
        /// Shows the TRNS*port Dialog Box
        /// </summary>
        internal static void ShowForm(Bentley.MicroStation.AddIn addIn)
        {
            if (s_current != null)
                return;

            // Settings are read again each time a new form is shown, so edits to the XML file take
            // effect on the next open.
            Settings = new MicrostationSettings(AssemblyFolderPath  + "\\Peltelin.TRNSport.xml");

            s_current = new MainForm(addIn);
            // The form is attached to the add-in as a top-level form before the window manager
            // docks it.
            s_current.AttachAsTopLevelForm(addIn, false);
            s_current.AutoOpen = false;
            s_current.NETDockable = true;

            Bentley.Windowing.WindowManager manager = Bentley.Windowing.WindowManager.GetForMicroStation();
            // The form's Name is used as both key and title, and the panel starts floating.
            s_current.m_windowContent = manager.DockPanel(s_current, s_current.Name, s_current.Name, Bentley.Windowing.DockLocation.Floating);

            // With every dock direction and roll-up turned off, the panel stays a fixed floating
            // window.
            s_current.m_windowContent.CanDockHorizontally = false;
            s_current.m_windowContent.CanDockInCenter = false;
            s_current.m_windowContent.CanDockVertically = false;
            s_current.m_windowContent.CanRollUpFloating = false;

            // Substring(15, 7) needs FullVersion to be at least 22 characters long, or it throws.
            s_current.m_windowContent.Caption = @"PELTELIN TRNS*port " +
                BRIVABEX.Versioning.VersionInformation.FullVersion
                    .Substring(15, 7);

            // This is hack to fix form display problem on in Bentley window on Windows 
            // 8 machines.  It adjusts form bounds to a few pixel.

            s_current.Size = new Size(s_current.Size.Width + 1, s_current.Size.Height - 1);
            // Puts back the original size, so the net change is zero and only the two resize
            // passes matter.
            s_current.Size = new Size(s_current.Size.Width - 1, s_current.Size.Height + 1);
        }

        internal static void CloseForm()
        {
            if (s_current == null)
                return;

            // Closes the docked panel and clears the singleton, so a later ShowForm builds a fresh
            // form and settings.
            s_current.m_windowContent.Close();
            s_current = null;
        }

        /// <summary>
        /// Handles the FormClosed event of the MainForm control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.FormClosedEventArgs"/> instance containing the event data.</param>
        void MainForm_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            // Ends the debug log that the constructor may have opened.
            Logging.CloseDocument();
            if (s_current != null)
                s_current.Dispose(true);
            s_current = null;
        }

        /// <summary>
        /// Handles the Click event of the btnInputBrowse control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void btninputbrowse_Click(object sender, EventArgs e)
        {
            // OpenFile returns an empty string when the dialog is cancelled, and nothing on the
            // form changes.
            string file = OpenFile(".xml");
            if (file == "")
                return;

            XmlDocument doc = new XmlDocument();
            try
            {
                // A malformed or unreadable file throws here, and the catch below shows the
                // message, leaving the earlier selections in place.
                doc.Load(file);

                #region ________Reading County(s)________
                // Both values come from the HeaderInfo element; CNTY1 and PCN can each hold a
                // comma-separated list.
                string counties_txt = XmlHelper.GetInnerText(doc, "/ItemsQuantityDataSet/HeaderInfo/CNTY1").Trim();
                string phase_center_numbers_txt = XmlHelper.GetInnerText(doc, "/ItemsQuantityDataSet/HeaderInfo/PCN").Trim();

                // Missing header values throw before the combos are cleared, so the old lists stay
                // as they were.
                if (counties_txt == "")
                {
                    throw new Exception("Selected XML document has no County specified.");
                }

                if (phase_center_numbers_txt == "")
                {
                    throw new Exception("Selected XML document has no Financial Number specified.");
                }

                // For example "Duval, St Johns" splits into "Duval" and " St Johns"; the loop
                // trims each piece.
                string[] counties = counties_txt.Split(',');
                string[] FinancialNumber = phase_center_numbers_txt.Split(',');

                // Selection is reset before Clear so no stale county stays selected.
                cboCounty.SelectedIndex = -1;
                cboCounty.Items.Clear();

                foreach (string t in counties)
                {
                    // Upper-cases and adds the dot, so "St Johns" becomes "ST. JOHNS", which can
                    // then match the settings list.
                    string tmpstr = t.Trim().ToUpper();
                    if (tmpstr == "ST JOHNS")
                        tmpstr = "ST. JOHNS";

                    if (tmpstr == "ST LUCIE")
                        tmpstr = "ST. LUCIE";

                    // Counties missing from Settings.CountyList are dropped without notice; if
                    // none match, the combo stays empty and the load step reports "County not
                    // selected."
                    if (!this.ValidateCounty(tmpstr))
                        continue;

                    this.cboCounty.Items.Add(tmpstr);

                }
                // A single valid county is selected for the user; with several, the user must
                // choose one.
                if (cboCounty.Items.Count == 1)
                {
                    cboCounty.SelectedIndex = 0;
                }
                #endregion

                #region ________Reading Phase Center Numbers________
                cboFinancialNumber.SelectedIndex= -1;
                cboFinancialNumber.Items.Clear();
                foreach (string fn in FinancialNumber)
                {
                    string tmpFN = fn.Trim();
                    // Format_FPI moves pos forward by one for each dash it adds, but the value is
                    // not read here.
                    int tmpFN_pos = (tmpFN.Length - 1);
                    // Every entry is added, even when formatting returns an empty string.
                    cboFinancialNumber.Items.Add(Format_FPI(tmpFN, ref tmpFN_pos));
                }
                if (cboFinancialNumber.Items.Count == 1)
                {
                    cboFinancialNumber.SelectedIndex = 0;
                }
                
                #endregion

                // The path is stored only after parsing succeeds, so the load button works on the
                // last file that was read.
                txtinputfile.Text = file;

                txtSheetTitle2.Text = "";
                // A new file resets the title to a default single line.
                txtSheetTitle1.Text = "SUMMARY OF PAY ITEMS";
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "PELTELIN TRNS*port");
            }

        }
        /// <summary>
        /// Upper-cases the candidate and compares it exactly with each list entry, so entries match
        /// only if they are stored in upper case.
        /// </summary>
        private bool ValidateCounty(string county)
        {
            foreach (string s in MainForm.Settings.CountyList)
            {
                if (county.ToUpper() == s)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Handles the Click event of the btnLoadSummary control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void btnLoadSummary_Click(object sender, EventArgs e)
        {
			// Opens a log section that Logging.Finished closes at the end of this method.
			TRNSport.Logging.NewMethod("MainForm.cs", "btnLoadSummary_Click");
            bool success = true;
            try
            {
                // These checks return before the form is disabled, so there are no controls to
                // restore on these exits.
                if (txtinputfile.Text == "")
                {
                    MessageBox.Show("XML file not selected.");
                    return;
                }
                if (!File.Exists(txtinputfile.Text))
                {
                    MessageBox.Show("XML file not found.");
                    return;
                }
                string vScounty = cboCounty.Text.Trim();
                if (vScounty == "")
                {
                    MessageBox.Show("County not selected.");
                    return;
                }
                string vFinancialNumber = cboFinancialNumber.Text.Trim();
                if (vFinancialNumber == "")
                {
                    MessageBox.Show("Financial Number not selected.");
                    return;
                }

                // Disables the form and swaps the button for the progress bar; DoEvents repaints
                // before the long drawing call blocks the UI thread.
                this.Enabled = false;
                btnLoadSummary.Visible = false;
                this.toolStripProgressBar1.Visible = true;
                Application.DoEvents();

                // Drawing runs on the UI thread; the progress bar and status label are passed in
                // so the drawer can report its progress.
                TableDrawingMicrostation vSummaryTable = new TableDrawingMicrostation(TRNSport_MicroStation.AddInMain.ComApp, MainForm.Settings);
                // GetSheetSettings runs before drawing starts; a non-numeric sheet number makes
                // int.Parse throw, and the catch below reports it.
                vSummaryTable.DrawTables(this.txtinputfile.Text, //file name and path
                    this.toolStripProgressBar1,
                    this.toolStripStatusLabel1,
                    GetSheetSettings(), vScounty, vFinancialNumber);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.Message);
                // A failure skips the "Finished" message but still goes through the cleanup below.
                success = false;
            }

            // Restores the controls after both a successful draw and a failed one.
            try
            {
				
				TRNSport.Logging.Entry("Cleanup");
                this.toolStripProgressBar1.Value = 0;
                this.toolStripProgressBar1.Visible = false;
                this.btnLoadSummary.Visible = true;
                this.toolStripStatusLabel1.Text = "";
                this.Enabled = true;
                if (success)
                {
				    TRNSport.Logging.Entry("Finished loading Pay Items");
                    MessageBox.Show("Finished loading Pay Items","PELTELIN TRNS*port");
                }
            }
            catch (Exception x)
            {
                MessageBox.Show(x.Message);
            }
			
			// Closes the log section opened by NewMethod.
			TRNSport.Logging.Finished();
        }

        /// <summary>
        /// Gets the sheet settings.
        /// </summary>
        /// <returns></returns>
        private LabelSheet GetSheetSettings()
        {
            // Takes a snapshot of the label-sheet controls; SheetPrefixAndNumber joins the two
            // boxes, so "A-" and "12" give "A-12".
            return new LabelSheet()
            {
                County = this.cboCounty.Text,
                FinancialNumber = this.cboFinancialNumber.Text,
                RoadNumber = this.txtRoadNumber.Text,
                SheetNumber = int.Parse(this.txtSheetNumber.Text),
                SheetNumberPrefix = this.txtSheetNoPrefix.Text,
                SheetPrefixAndNumber = this.txtSheetNoPrefix.Text + this.txtSheetNumber.Text,
                SheetTitle2 = this.txtSheetTitle2.Text,
                SheetTitle1 = this.txtSheetTitle1.Text,
                LabelSheetChecked = this.chkLabelSheet.Checked,
            };
        }

        /// <summary>
        /// Opens a file dialog box.
        /// </summary>
        /// <param name="extension"></param>
        /// <returns></returns>
        private string OpenFile(string extension)
        {
            // Accepts "xml" or ".xml": both become ".xml" with file type "xml", giving the filter
            // "xml files (*.xml)|*.xml|All files (*.*)|*.*".
            if (!extension.StartsWith("."))
                extension = "." + extension;

            string ftype = extension.TrimStart(new char[] { '.' });

            OpenFileDialog ofd = new OpenFileDialog();
            ofd.Title = "Please select a " + extension + " file";
            ofd.Filter = ftype + " files (*" + extension + @")|*" + extension + @"|All files (*.*)|*.*";
            DialogResult dr = ofd.ShowDialog();
            // Any other dialog result, such as Cancel, returns an empty string.
            if (dr == DialogResult.OK || dr == DialogResult.Yes)
                return ofd.FileName;
            return "";
        }

        /// <summary>
        /// Removes dashes and spaces, then puts dashes before the 7th, 8th and 10th characters and
        /// keeps at most 11 characters. For example "1234567890123" becomes "123456-7-89-01" and
        /// pos moves forward by 3. An exception yields an empty string.
        /// </summary>
        internal string Format_FPI(string inVal, ref int pos)
        {
            string retVal = "";
            try
            {
                string tmp = "";
                for (int i = 0; i < inVal.Length; i++)
                {
                    // Removes every dash and space, so input that is already formatted gets
                    // normalised again.
                    if (inVal.Substring(i, 1) != "-" && inVal.Substring(i, 1) != " ")
                        tmp += inVal.Substring(i, 1);
                }
                for (int i = 0; i < tmp.Length; i++)
                {
                    // The indexes refer to the stripped string, so dashes go before its characters
                    // at positions 6, 7 and 9.
                    if (i == 6 || i == 7 || i == 9)
                    {
                        pos++;
                        retVal += "-";
                    }
                    // Stops after index 10, so characters past the eleventh are dropped.
                    if (i > 10)
                        break;
                    retVal += tmp.Substring(i, 1);
                }
            }
            catch
            {
                retVal = "";
            }
            // An empty input starts pos at -1; this sets it to 0.
            if (pos < 0) pos = 0;
            return retVal;
        }

        /// <summary>
        /// True only for the ASCII digits '0' to '9'.
        /// </summary>
        private bool numerical(char tfn)
        {
            string myNumbers = "0123456789";
            for (int zz = 0; zz <= 9; zz++)
            {
                if (myNumbers[zz] == tfn)
                {

                    return (true);
                }
            }
            return (false);
        }

        /// <summary>
        /// Blocks every key except ASCII digits and backspace (character code 8).
        /// </summary>
        private void txtFinancialNumber_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (
                 (!numerical(e.KeyChar)) && (e.KeyChar != 8))
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Blocks every key except ASCII digits and backspace, the same rule as the
        /// financial-number filter.
        /// </summary>
        private void txtSheetNumber_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (
                 (!numerical(e.KeyChar)) && (e.KeyChar != 8))
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Maps the sheet type to its prefix. The flag makes the TextChanged handler ignore the
        /// text it sets here. The strings must match the combo items exactly, including
        /// "Architech".
        /// </summary>
        private void cboSheetNumber_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!this.events_enabled)
                return;

            this.events_enabled = false;
			if (this.cboSheetNumber.Text == "Roadway")
            {
                txtSheetNoPrefix.Text = "";
            }
			if (this.cboSheetNumber.Text == "Architech")
            {
                txtSheetNoPrefix.Text = "A-";
            }
			if (this.cboSheetNumber.Text == "Landscape")
            {
                txtSheetNoPrefix.Text = "LD-";
            }
			if (this.cboSheetNumber.Text == "Lighting")
            {
                txtSheetNoPrefix.Text = "L-";
            }
			if (this.cboSheetNumber.Text == "Signal")
            {
                txtSheetNoPrefix.Text = "T-";
            }
			if (this.cboSheetNumber.Text == "Sign/Mark")
            {
                txtSheetNoPrefix.Text = "S-";
            }
			if (this.cboSheetNumber.Text == "Other")
            {
                txtSheetNoPrefix.Text = "";
            }
            this.events_enabled = true;
        }

        /// <summary>
        /// Maps the typed prefix back to a sheet type, with or without the trailing dash. For
        /// example "L" selects Lighting and "LD" selects Landscape. Setting Text on the drop-down
        /// list selects the matching item, and the flag makes its SelectedIndexChanged return at
        /// once.
        /// </summary>
        private void txtSheetNoPrefix_TextChanged(object sender, EventArgs e)
        {
            if (!this.events_enabled)
                return;

            this.events_enabled = false;
            if (txtSheetNoPrefix.Text == "A" || txtSheetNoPrefix.Text == "A-")
            {
                this.cboSheetNumber.Text = "Architech";
            }
            else if (txtSheetNoPrefix.Text == "LD" || txtSheetNoPrefix.Text == "LD-")
            {
                this.cboSheetNumber.Text = "Landscape";
            }
            else if (txtSheetNoPrefix.Text == "L" || txtSheetNoPrefix.Text == "L-")
            {
                this.cboSheetNumber.Text = "Lighting";
            }
            else if (txtSheetNoPrefix.Text == "T" || txtSheetNoPrefix.Text == "T-")
            {
                this.cboSheetNumber.Text = "Signal";
            }
            else if (txtSheetNoPrefix.Text == "S" || txtSheetNoPrefix.Text == "S-")
            {
                this.cboSheetNumber.Text = "Sign/Mark";
            }
            else if (txtSheetNoPrefix.Text.Trim() == "")
            {
                this.cboSheetNumber.Text = "Roadway";
            }
            else
            {
                this.cboSheetNumber.Text = "Other";
            }
            this.events_enabled = true;
        }

        /// <summary>
        /// On leaving, adds a dash to a short non-blank prefix, so "LD" becomes "LD-". A
        /// 4-character prefix, the MaxLength, or one that already ends in "-" stays as it is.
        /// Setting Text raises TextChanged, which syncs the combo again.
        /// </summary>
        private void txtSheetNoPrefix_Leave(object sender, EventArgs e)
        {
            string tmpStr = txtSheetNoPrefix.Text;
            if (tmpStr.Length < 4 && (!tmpStr.EndsWith("-")) && (tmpStr.Trim() != ""))
                tmpStr += "-";
            txtSheetNoPrefix.Text = tmpStr;

        }

        private void chkLabelSheet_CheckedChanged(object sender, EventArgs e)
        {
            // The label-sheet fields can be edited only while the box is checked.
            grpLabelSheet.Enabled = this.chkLabelSheet.Checked;
        }

        private void txtSheetTitle1_Leave(object sender, EventArgs e)
        {
            this.FormatSheetTitleMultiLine();
        }

        private void txtSheetTitle2_Leave(object sender, EventArgs e)
        {
            this.FormatSheetTitleMultiLine();
        }
        private void FormatSheetTitleMultiLine()
        {
            if (txtSheetTitle1.Text == "")
            {
                txtSheetTitle1.Text = txtSheetTitle2.Text;
                txtSheetTitle2.Text = "";
            }

            if (txtSheetTitle2.Text == "")
            {
                txtSheetTitle1.MaxLength = 30;
                return;
            }


            if (txtSheetTitle1.Text.Length > 24)        
                txtSheetTitle1.Text = txtSheetTitle1.Text.Substring(0, 24);
            txtSheetTitle1.MaxLength = 24;
            

        }
        private void txtSheetNumber_Leave(object sender, EventArgs e)
        {
            // Puts back the designer default "2", so GetSheetSettings has a number to parse after
            // the user clears the box.
            if (txtSheetNumber.Text == "")
                txtSheetNumber.Text = "2";
        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.btnInputBrowse = new System.Windows.Forms.Button();
            this.txtinputfile = new System.Windows.Forms.TextBox();
            this.lbleinputfile = new System.Windows.Forms.Label();
            this.chkLabelSheet = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.grpLabelSheet = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtSheetTitle2 = new System.Windows.Forms.TextBox();
            this.cboSheetNumber = new System.Windows.Forms.ComboBox();
            this.lblsheetnbr = new System.Windows.Forms.Label();
            this.txtSheetNumber = new System.Windows.Forms.TextBox();
            this.txtSheetNoPrefix = new System.Windows.Forms.TextBox();
            this.txtSheetTitle1 = new System.Windows.Forms.TextBox();
            this.txtRoadNumber = new System.Windows.Forms.TextBox();
            this.lblsheet = new System.Windows.Forms.Label();
            this.lblnbr = new System.Windows.Forms.Label();
            this.lblroadnbr = new System.Windows.Forms.Label();
            this.cboCounty = new System.Windows.Forms.ComboBox();
            this.lblfinancial = new System.Windows.Forms.Label();
            this.lblcounty = new System.Windows.Forms.Label();
            this.btnLoadSummary = new System.Windows.Forms.Button();
            this.backgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripProgressBar1 = new System.Windows.Forms.ToolStripProgressBar();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.cboFinancialNumber = new System.Windows.Forms.ComboBox();
            this.grpLabelSheet.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnInputBrowse
            // 
            this.btnInputBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnInputBrowse.Location = new System.Drawing.Point(337, 17);
            this.btnInputBrowse.Name = "btnInputBrowse";
            this.btnInputBrowse.Size = new System.Drawing.Size(75, 23);
            this.btnInputBrowse.TabIndex = 1;
            this.btnInputBrowse.Text = "Browse...";
            this.btnInputBrowse.UseVisualStyleBackColor = true;
            this.btnInputBrowse.Click += new System.EventHandler(this.btninputbrowse_Click);
            // 
            // txtinputfile
            // 
            this.txtinputfile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtinputfile.Location = new System.Drawing.Point(116, 19);
            this.txtinputfile.Name = "txtinputfile";
            this.txtinputfile.Size = new System.Drawing.Size(217, 20);
            this.txtinputfile.TabIndex = 0;
            // 
            // lbleinputfile
            // 
            this.lbleinputfile.AutoSize = true;
            this.lbleinputfile.Location = new System.Drawing.Point(58, 22);
            this.lbleinputfile.Name = "lbleinputfile";
            this.lbleinputfile.Size = new System.Drawing.Size(53, 13);
            this.lbleinputfile.TabIndex = 7;
            this.lbleinputfile.Text = "Input File:";
            this.lbleinputfile.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // chkLabelSheet
            // 
            this.chkLabelSheet.AutoSize = true;
            this.chkLabelSheet.Checked = true;
            this.chkLabelSheet.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkLabelSheet.Location = new System.Drawing.Point(34, 117);
            this.chkLabelSheet.Name = "chkLabelSheet";
            this.chkLabelSheet.Size = new System.Drawing.Size(83, 17);
            this.chkLabelSheet.TabIndex = 4;
            this.chkLabelSheet.Text = "Label Sheet";
            this.chkLabelSheet.UseVisualStyleBackColor = true;
            this.chkLabelSheet.CheckedChanged += new System.EventHandler(this.chkLabelSheet_CheckedChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(12, 121);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(0, 13);
            this.label4.TabIndex = 9;
            // 
            // grpLabelSheet
            // 
            this.grpLabelSheet.Controls.Add(this.label2);
            this.grpLabelSheet.Controls.Add(this.label1);
            this.grpLabelSheet.Controls.Add(this.txtSheetTitle2);
            this.grpLabelSheet.Controls.Add(this.cboSheetNumber);
            this.grpLabelSheet.Controls.Add(this.lblsheetnbr);
            this.grpLabelSheet.Controls.Add(this.txtSheetNumber);
            this.grpLabelSheet.Controls.Add(this.txtSheetNoPrefix);
            this.grpLabelSheet.Controls.Add(this.txtSheetTitle1);
            this.grpLabelSheet.Controls.Add(this.txtRoadNumber);
            this.grpLabelSheet.Controls.Add(this.lblsheet);
            this.grpLabelSheet.Controls.Add(this.lblnbr);
            this.grpLabelSheet.Controls.Add(this.lblroadnbr);
            this.grpLabelSheet.Location = new System.Drawing.Point(10, 121);
            this.grpLabelSheet.Name = "grpLabelSheet";
            this.grpLabelSheet.Size = new System.Drawing.Size(403, 145);
            this.grpLabelSheet.TabIndex = 10;
            this.grpLabelSheet.TabStop = false;
            this.grpLabelSheet.Text = "                                    ";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(26, 71);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(61, 13);
            this.label2.TabIndex = 15;
            this.label2.Text = "Sheet Title:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(88, 81);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(39, 13);
            this.label1.TabIndex = 14;
            this.label1.Text = "Line 2:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtSheetTitle2
            // 
            this.txtSheetTitle2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetTitle2.Location = new System.Drawing.Point(132, 78);
            this.txtSheetTitle2.MaxLength = 24;
            this.txtSheetTitle2.Name = "txtSheetTitle2";
            this.txtSheetTitle2.Size = new System.Drawing.Size(257, 20);
            this.txtSheetTitle2.TabIndex = 7;
            this.txtSheetTitle2.Leave += new System.EventHandler(this.txtSheetTitle2_Leave);
            // 
            // cboSheetNumber
            // 
            this.cboSheetNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSheetNumber.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cboSheetNumber.FormattingEnabled = true;
            this.cboSheetNumber.Items.AddRange(new object[] {
            "Roadway",
            "Architech",
            "Landscape",
            "Lighting",
            "Signal",
            "Sign/Mark",
            "Other"});
            this.cboSheetNumber.Location = new System.Drawing.Point(187, 106);
            this.cboSheetNumber.Name = "cboSheetNumber";
            this.cboSheetNumber.Size = new System.Drawing.Size(87, 21);
            this.cboSheetNumber.TabIndex = 9;
            this.cboSheetNumber.SelectedIndexChanged += new System.EventHandler(this.cboSheetNumber_SelectedIndexChanged);
            // 
            // lblsheetnbr
            // 
            this.lblsheetnbr.AutoSize = true;
            this.lblsheetnbr.Location = new System.Drawing.Point(20, 109);
            this.lblsheetnbr.Name = "lblsheetnbr";
            this.lblsheetnbr.Size = new System.Drawing.Size(107, 13);
            this.lblsheetnbr.TabIndex = 10;
            this.lblsheetnbr.Text = "Sheet Number Prefix:";
            this.lblsheetnbr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // txtSheetNumber
            // 
            this.txtSheetNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetNumber.Location = new System.Drawing.Point(333, 106);
            this.txtSheetNumber.MaxLength = 6;
            this.txtSheetNumber.Name = "txtSheetNumber";
            this.txtSheetNumber.Size = new System.Drawing.Size(56, 20);
            this.txtSheetNumber.TabIndex = 10;
            this.txtSheetNumber.Text = "2";
            this.txtSheetNumber.Leave += new System.EventHandler(this.txtSheetNumber_Leave);
            // 
            // txtSheetNoPrefix
            // 
            this.txtSheetNoPrefix.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetNoPrefix.Location = new System.Drawing.Point(132, 106);
            this.txtSheetNoPrefix.MaxLength = 4;
            this.txtSheetNoPrefix.Name = "txtSheetNoPrefix";
            this.txtSheetNoPrefix.Size = new System.Drawing.Size(49, 20);
            this.txtSheetNoPrefix.TabIndex = 8;
            this.txtSheetNoPrefix.TextChanged += new System.EventHandler(this.txtSheetNoPrefix_TextChanged);
            this.txtSheetNoPrefix.Leave += new System.EventHandler(this.txtSheetNoPrefix_Leave);
            // 
            // txtSheetTitle1
            // 
            this.txtSheetTitle1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtSheetTitle1.Location = new System.Drawing.Point(132, 56);
            this.txtSheetTitle1.MaxLength = 30;
            this.txtSheetTitle1.Name = "txtSheetTitle1";
            this.txtSheetTitle1.Size = new System.Drawing.Size(257, 20);
            this.txtSheetTitle1.TabIndex = 6;
            this.txtSheetTitle1.Leave += new System.EventHandler(this.txtSheetTitle1_Leave);
            // 
            // txtRoadNumber
            // 
            this.txtRoadNumber.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.txtRoadNumber.Location = new System.Drawing.Point(131, 28);
            this.txtRoadNumber.MaxLength = 7;
            this.txtRoadNumber.Name = "txtRoadNumber";
            this.txtRoadNumber.Size = new System.Drawing.Size(71, 20);
            this.txtRoadNumber.TabIndex = 5;
            // 
            // lblsheet
            // 
            this.lblsheet.AutoSize = true;
            this.lblsheet.Location = new System.Drawing.Point(88, 59);
            this.lblsheet.Name = "lblsheet";
            this.lblsheet.Size = new System.Drawing.Size(39, 13);
            this.lblsheet.TabIndex = 4;
            this.lblsheet.Text = "Line 1:";
            this.lblsheet.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblnbr
            // 
            this.lblnbr.AutoSize = true;
            this.lblnbr.Location = new System.Drawing.Point(284, 109);
            this.lblnbr.Name = "lblnbr";
            this.lblnbr.Size = new System.Drawing.Size(47, 13);
            this.lblnbr.TabIndex = 3;
            this.lblnbr.Text = "Number:";
            // 
            // lblroadnbr
            // 
            this.lblroadnbr.AutoSize = true;
            this.lblroadnbr.Location = new System.Drawing.Point(50, 31);
            this.lblroadnbr.Name = "lblroadnbr";
            this.lblroadnbr.Size = new System.Drawing.Size(76, 13);
            this.lblroadnbr.TabIndex = 0;
            this.lblroadnbr.Text = "Road Number:";
            this.lblroadnbr.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // cboCounty
            // 
            this.cboCounty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCounty.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cboCounty.FormattingEnabled = true;
            this.cboCounty.Location = new System.Drawing.Point(116, 48);
            this.cboCounty.Name = "cboCounty";
            this.cboCounty.Size = new System.Drawing.Size(144, 21);
            this.cboCounty.TabIndex = 2;
            // 
            // lblfinancial
            // 
            this.lblfinancial.AutoSize = true;
            this.lblfinancial.Location = new System.Drawing.Point(19, 78);
            this.lblfinancial.Name = "lblfinancial";
            this.lblfinancial.Size = new System.Drawing.Size(92, 13);
            this.lblfinancial.TabIndex = 2;
            this.lblfinancial.Text = "Financial Number:";
            this.lblfinancial.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblcounty
            // 
            this.lblcounty.AutoSize = true;
            this.lblcounty.Location = new System.Drawing.Point(68, 51);
            this.lblcounty.Name = "lblcounty";
            this.lblcounty.Size = new System.Drawing.Size(43, 13);
            this.lblcounty.TabIndex = 1;
            this.lblcounty.Text = "County:";
            this.lblcounty.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // btnLoadSummary
            // 
            this.btnLoadSummary.Location = new System.Drawing.Point(121, 283);
            this.btnLoadSummary.Name = "btnLoadSummary";
            this.btnLoadSummary.Size = new System.Drawing.Size(180, 28);
            this.btnLoadSummary.TabIndex = 11;
            this.btnLoadSummary.Text = "Load Summary of Pay Items";
            this.btnLoadSummary.UseVisualStyleBackColor = true;
            this.btnLoadSummary.Click += new System.EventHandler(this.btnLoadSummary_Click);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "FLFlag.ico");
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar1,
            this.toolStripStatusLabel1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 323);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(421, 22);
            this.statusStrip1.TabIndex = 16;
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
            // cboFinancialNumber
            // 
            this.cboFinancialNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFinancialNumber.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cboFinancialNumber.FormattingEnabled = true;
            this.cboFinancialNumber.Location = new System.Drawing.Point(116, 75);
            this.cboFinancialNumber.Name = "cboFinancialNumber";
            this.cboFinancialNumber.Size = new System.Drawing.Size(144, 21);
            this.cboFinancialNumber.TabIndex = 3;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(421, 345);
            this.Controls.Add(this.cboFinancialNumber);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.chkLabelSheet);
            this.Controls.Add(this.btnLoadSummary);
            this.Controls.Add(this.cboCounty);
            this.Controls.Add(this.grpLabelSheet);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.lbleinputfile);
            this.Controls.Add(this.txtinputfile);
            this.Controls.Add(this.btnInputBrowse);
            this.Controls.Add(this.lblcounty);
            this.Controls.Add(this.lblfinancial);
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.Text = "PELTELIN TRNS*port";
            this.grpLabelSheet.ResumeLayout(false);
            this.grpLabelSheet.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion Windows Form Designer generated code

        #region Private Data Members

        /// <summary>
        /// Container that owns components such as imageList1; Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Button btnInputBrowse;
        private System.Windows.Forms.TextBox txtinputfile;
        private System.Windows.Forms.Label lbleinputfile;
        private System.Windows.Forms.CheckBox chkLabelSheet;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.GroupBox grpLabelSheet;
        private System.Windows.Forms.Button btnLoadSummary;
        /// <summary>
        /// Drop-down list of sheet types; its items are the strings the prefix handlers compare
        /// against.
        /// </summary>
        private System.Windows.Forms.ComboBox cboSheetNumber;
        private System.Windows.Forms.Label lblsheetnbr;
        private System.Windows.Forms.TextBox txtSheetNumber;
        /// <summary>
        /// Holds at most 4 upper-case characters, which limits the prefixes txtSheetNoPrefix_Leave
        /// can complete with a dash.
        /// </summary>
        private System.Windows.Forms.TextBox txtSheetNoPrefix;
        private System.Windows.Forms.TextBox txtSheetTitle1;
        private System.Windows.Forms.TextBox txtRoadNumber;
        private System.Windows.Forms.Label lblsheet;
        private System.Windows.Forms.Label lblnbr;
        private System.Windows.Forms.Label lblfinancial;
        private System.Windows.Forms.Label lblcounty;
        private System.Windows.Forms.Label lblroadnbr;
        private System.Windows.Forms.ComboBox cboCounty;
        private System.ComponentModel.BackgroundWorker backgroundWorker;
        private ImageList imageList1;

        private StatusStrip statusStrip1;
        private ToolStripStatusLabel toolStripStatusLabel1;
        /// <summary>
        /// Has a Maximum of 10 and a Step of 1; it is handed to DrawTables to show progress and
        /// reset to 0 afterwards.
        /// </summary>
        private ToolStripProgressBar toolStripProgressBar1;
        private TextBox txtSheetTitle2;
        private Label label2;
        private Label label1;
        

        #endregion Private Data Members

        /// <summary>
        /// Filled from the PCN header values after Format_FPI formats them; its text is the
        /// financial number sent to the drawer.
        /// </summary>
        private ComboBox cboFinancialNumber;
    }
}
