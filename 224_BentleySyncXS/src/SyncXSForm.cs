/*
 * Copies cross-section graphics from a chosen source model into a target model of the same design
 * file, the target being the model active when the dialog opens or later becomes active. The level
 * list shows levels used in the source that match wildcard patterns from a level-list file,
 * pre-checking those the target does not use yet. ProcessSections activates the source and then
 * the target, discovers each one's cross sections, pairs them by internal station and copies each
 * source element shifted by the window offset. _SourceModel, _TargetModel and blnMyChange are
 * shared by handlers and processing, and WriteLog records each step in a dated file.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation;
using Bentley.MicroStation.Elements;
using Bentley.MicroStation.InteropServices;

using Bentley.InRoads.Sdk.CrossSection;


namespace Bentley.SyncXS
{
    public partial class SyncXSForm : Bentley.MicroStation.WinForms.Adapter
    {
        public const int SUCCESS = 0;
        /// <summary>
        /// While true, ModelChangedHandler ignores active-model changes, so the Activate calls in
        /// ProcessSections do not replace the target or rebuild the lists.
        /// </summary>
        bool blnMyChange = false;

        /// <summary>
        /// _SourceModel is null while the placeholder is selected; _TargetModel is the model that
        /// was active when the dialog opened or last became active.
        /// </summary>
        Bentley.Interop.MicroStationDGN.ModelReference _SourceModel = null;
        Bentley.Interop.MicroStationDGN.ModelReference _TargetModel = null;

        /// <summary>
        /// Single dialog instance shared by ShowForm and CloseForm; null or disposed means a new
        /// one must be built.
        /// </summary>
        public static SyncXSForm mainDialog = null;
        public Bentley.MicroStation.AddIn mAddIn;
        
        
        internal SyncXSForm()
        {
            this.InitializeComponent();

            this.AttachAsTopLevelForm(SyncXSAddIn.MyAddin, true);
        }

        private void SyncXSForm_Shown(object sender, EventArgs e)
        {
            var Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
            // Each part is padded to two digits, so assembly version 1.2.3 shows as "01.02.03".
            string VersionText = Version.Major.ToString("00") + "." + Version.Minor.ToString("00") + "." + Version.Build.ToString("00");

            this.Text = "Synchronize XS Graphics - v" + VersionText;

            SyncXSAddIn.MyAddin.NewDesignFileEvent += new Bentley.MicroStation.AddIn.NewDesignFileEventHandler(DesignFileChangedHandler);
            // Removing before adding leaves exactly one subscription even if Shown runs again.
            SyncXSAddIn.MyAddin.ModelChangedEvent -= new Bentley.MicroStation.AddIn.ModelChangedEventHandler(ModelChangedHandler);
            SyncXSAddIn.MyAddin.ModelChangedEvent += new Bentley.MicroStation.AddIn.ModelChangedEventHandler(ModelChangedHandler);

            // Must run before UpdateModelList: setting the combo selection fires
            // cboSourceModel_SelectedIndexChanged, whose UpdateLevelList reads
            // _LevelNameListFromFile.
            LoadLevelNamesFromFile();

            // The model active when the dialog opens becomes the target, and the source list
            // leaves it out. It is set before the list is filled: selecting a source fills the
            // level list, which compares with the target.
            _TargetModel = Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveModelReference;
            lblTargetModel.Text = _TargetModel.Name;

            UpdateModelList();
        }

        private void SyncXSForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Unhooks both handlers so a closed form no longer receives application events.
            SyncXSAddIn.MyAddin.ModelChangedEvent -= new Bentley.MicroStation.AddIn.ModelChangedEventHandler(ModelChangedHandler);
            SyncXSAddIn.MyAddin.NewDesignFileEvent -= new Bentley.MicroStation.AddIn.NewDesignFileEventHandler(DesignFileChangedHandler);
        }

        public void InitializeDialog()
        {

        }
        
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //********************************
        public static void ShowForm(Bentley.MicroStation.AddIn addIn)
        {
            // Builds the dialog only when none exists or the old one was disposed; otherwise the
            // existing instance is reattached and shown again.
            if (mainDialog == null || mainDialog.IsDisposed)
            {
                mainDialog = new SyncXSForm();

                // bail on instantiation failure which can occur if we are in non-graphical mode.
                if (mainDialog.IsDisposed)
                {
                    return;
                }

                mainDialog.AttachAsTopLevelForm(addIn, false);
            }
            else
            {
                mainDialog.AttachAsTopLevelForm(addIn, false);
            }

            // The remove-then-add pair keeps a single subscription of SyncXSAddIn.MainForm's
            // handler across repeated calls.
            addIn.ModelChangedEvent -= new Bentley.MicroStation.AddIn.ModelChangedEventHandler(SyncXSAddIn.MainForm.ModelChangedHandler);
            addIn.ModelChangedEvent += new Bentley.MicroStation.AddIn.ModelChangedEventHandler(SyncXSAddIn.MainForm.ModelChangedHandler);

            mainDialog.Show();

            mainDialog.mAddIn = addIn;
        }

        //********************************
        public static void CloseForm()
        {
            // Does nothing when no dialog is open; otherwise it detaches and disposes, closes, and
            // clears mainDialog so the next ShowForm builds a fresh one.
            if (mainDialog == null) return;

            mainDialog.MyDetach();
            mainDialog.Close();

            mainDialog = null;
        }

        //********************************
        private void MyDetach()
        {
            if (mainDialog != null)
            {
                mainDialog.DetachFromMicroStation();

                // sort of like calling the base class form's "Close()" function, but Close() also ends the messageloop (not what we want).
                mainDialog.Dispose();
            }
        }

        public void ModelChangedHandler(Bentley.MicroStation.AddIn addInApp, Bentley.MicroStation.AddIn.ModelChangedEventArgs e)
        {
            // Only a change of active model counts, and only when ProcessSections did not cause
            // it: the newly active model becomes the target.
            if (e.Change == Bentley.MicroStation.AddIn.ModelChangedEventArgs.ChangeType.Active)
            {
                if (!blnMyChange)
                {
                    _TargetModel = Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveModelReference;
                    lblTargetModel.Text = _TargetModel.Name;

                    string OrigSourceModel = cboSourceModel.Text;

                    // Rebuilding the list resets the selection to the placeholder or the only
                    // other model, so the previous source name is put back afterwards unless it is
                    // now the target.
                    UpdateModelList();

                    if (_TargetModel.Name != OrigSourceModel)
                    {
                        cboSourceModel.SelectedItem = OrigSourceModel;
                    }

                    // Refreshes the level check states, which depend on what the new target
                    // already uses.
                    UpdateLevelList();
                }
            }
        }

        public void DesignFileChangedHandler(Bentley.MicroStation.AddIn addInApp, Bentley.MicroStation.AddIn.NewDesignFileEventArgs e)
        {
            // After a file opens, only the source list is rebuilt from that file's models.
            if (e.WhenCode == Bentley.MicroStation.AddIn.NewDesignFileEventArgs.When.AfterDesignFileOpen)
            {
                UpdateModelList();
            }
        }

        List<string> _LevelNameListFromFile;
        /// <summary>
        /// Reads wildcard level patterns, one per line, from SyncXS_LevelList.txt in the
        /// application folder, or from the file named by the SyncXS_LevelListFile configuration
        /// variable when that file exists. Lines starting with // after trimming are skipped; the
        /// rest are stored trimmed and upper-cased. A blank line becomes an empty pattern, which
        /// matches every level name. A read error is swallowed, keeping the lines already read; a
        /// missing file leaves the list empty, which UpdateLevelList treats as no filter.
        /// </summary>
        private void LoadLevelNamesFromFile()
        {
            _LevelNameListFromFile = new List<string>();

            string sFileName = SyncXSAddIn.GetAppPath() + @"\SyncXS_LevelList.txt";

            if (Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveWorkspace.IsConfigurationVariableDefined("SyncXS_LevelListFile"))
            {
                string FileNameOfLevelListFile = Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("SyncXS_LevelListFile", false).Trim();
                if (File.Exists(FileNameOfLevelListFile))
                {
                    sFileName = FileNameOfLevelListFile;
                }
            }

            if (File.Exists(sFileName))
            {
                try
                {
                    using (var reader = new System.IO.StreamReader(sFileName))
                    {
                        while (!reader.EndOfStream)
                        {
                            string LevelName = reader.ReadLine();
                            if (!LevelName.Trim().StartsWith("//"))
                            {
                                _LevelNameListFromFile.Add(LevelName.Trim().ToUpper());
                            }
                        }
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// Turns a wildcard pattern into a regex: backslash and dot become literal, ? matches one
        /// character, * matches any run, and a space matches any whitespace character. Other
        /// characters keep their regex meaning, and the result is not anchored, so "PAV*" matches
        /// both "PAVEMENT" and "EX_PAVEMENT".
        /// </summary>
        private bool StringIsLike(string pattern, string text, bool caseSensitive = false)
        {
            pattern = pattern.Replace(@"\", @"\\");
            pattern = pattern.Replace(".", "\\.");
            pattern = pattern.Replace("?", ".");
            pattern = pattern.Replace("*", ".*?");
            pattern = pattern.Replace(" ", @"\s");

            return new Regex(pattern, caseSensitive ? 0 : RegexOptions.IgnoreCase).IsMatch(text);
        }

        /// <summary>
        /// Index 0 is the "&lt;Select&gt;" placeholder, followed by every model of the active file
        /// except the active one, compared by name. With exactly one other model (two items) that
        /// model is selected automatically. Setting SelectedIndex after Clear fires
        /// cboSourceModel_SelectedIndexChanged, which sets _SourceModel and refills the levels.
        /// </summary>
        private void UpdateModelList()
        {
            cboSourceModel.Items.Clear();
            cboSourceModel.Items.Add("<Select>");
            foreach (Bentley.Interop.MicroStationDGN.ModelReference ActiveModel in Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveDesignFile.Models)
            {
                if (ActiveModel.Name != Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveModelReference.Name)
                {
                    cboSourceModel.Items.Add(ActiveModel.Name);
                }
            }
            if (cboSourceModel.Items.Count == 2)
            {
                cboSourceModel.SelectedIndex = 1;
            }
            else
            {
                cboSourceModel.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// True when any stored pattern matches the name through StringIsLike.
        /// </summary>
        private bool LevelNameListFromFileContains(string LevelName)
        {
            foreach (string Name in _LevelNameListFromFile)
            {
                if (StringIsLike(Name, LevelName))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Lists the levels used in the source model, filtered by the pattern list unless it is
        /// empty. A level starts checked only when the target model does not use it yet, so levels
        /// that already hold graphics in the target start unchecked.
        /// </summary>
        private void UpdateLevelList()
        {
            chlLevels.Items.Clear();
            if (_SourceModel != null)
            {
                foreach (Bentley.Interop.MicroStationDGN.Level ActiveLevel in _SourceModel.Levels)
                {
                    if (ActiveLevel.IsInUseWithinModel(_SourceModel))
                    {
                        //  Only add the Level if it is on the File containing the H, V, and P Line Heights 
                        if ((_LevelNameListFromFile.Count == 0) || (LevelNameListFromFileContains(ActiveLevel.Name.ToUpper())))
                        {
                            chlLevels.Items.Add(ActiveLevel.Name, !ActiveLevel.IsInUseWithinModel(_TargetModel));
                        }
                    }
                }
            }
        }
        #region Form Events
        //********************************
        private void cboSourceModel_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The placeholder clears the source; any other name is looked up in the active file,
            // and on failure an error is shown and _SourceModel keeps its previous value.
            if (cboSourceModel.Text == "<Select>")
            {
                _SourceModel = null;
            }
            else
            {
                try
                {
                    _SourceModel = Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveDesignFile.Models[cboSourceModel.Text];
                }
                catch
                {
                    MessageBox.Show("Could not set source model from name (" + cboSourceModel.Text + ")", "Error setting Source Model", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            UpdateLevelList();
        }

        //********************************
        private void chkLevelsToSync_CheckedChanged(object sender, EventArgs e)
        {
            // Sets every listed level to the state of the master checkbox.
            for (int i = 0; i < chlLevels.Items.Count; i++)
            {
                chlLevels.SetItemChecked(i, chkLevelsToSync.Checked);
            }
        }

        //********************************
        private void btnProcess_Click(object sender, EventArgs e)
        {
            // Processing needs a source model and at least one checked level.
            if (_SourceModel == null)
            {
                MessageBox.Show("Please select a Source Model", "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else if (chlLevels.CheckedIndices.Count == 0)
            {
                MessageBox.Show("Please check on at least one level to copy from the Source Model", "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                ProcessSections();
            }
        }
        #endregion
        //********************************
        private void ProcessSections()
        {
            DateTime StartTime = DateTime.Now;
            List<string> ListOfLevelNames = new List<string>();
            int i;
            for (i = 0; i < chlLevels.CheckedItems.Count; i++)
            {
                ListOfLevelNames.Add(chlLevels.CheckedItems[i].ToString());
            }
            double ExpandHorizontallyBy = 0, ExpandVerticallyBy = 0;
            if (chkExpandSearchRange.Checked)
            {
                // A failed parse sets the value to 0, the same value the Leave handlers write back
                // for invalid text.
                double.TryParse(txtExpandHorizontally.Text, out ExpandHorizontallyBy);
                double.TryParse(txtExpandVertically.Text, out ExpandVerticallyBy);
            }

            WriteLog("");

            WriteLog("Syncing Cross Sections from " + cboSourceModel.Text + " to " + lblTargetModel.Text);

            // Set before activating models so the resulting model-change events do not retarget
            // the dialog; cleared only after the target is active again.
            blnMyChange = true;

            try
            {
                _SourceModel.Activate();
                // Source sections are collected into the shared SyncXSAddIn.XSList_Source, limited
                // to the checked levels; a discovery error or an empty result is reported but
                // processing continues.
                SyncXSAddIn.XSList_Source.DiscoverCrossSections(ListOfLevelNames, ExpandHorizontallyBy, ExpandVerticallyBy);
                if (SyncXSAddIn.XSList_Source.Count == 0)
                {
                    MessageBox.Show("No cross sections found in model " + cboSourceModel.Text, "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {
                MessageBox.Show("Error discovering cross sections in model " + cboSourceModel.Text, "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            WriteLog("Discovered " +
                SyncXSAddIn.XSList_Source.Count + " Cross Sections in the Source Model");

            //  Now, process the Target model (a new set)
            _TargetModel.Activate();
            CrossSections XSList_Target = new CrossSections(); //  You need this object to store the XS's in teh target file

            try
            {
                // The target is searched with a null level list and the same expansion values.
                XSList_Target.DiscoverCrossSections(null, ExpandHorizontallyBy, ExpandVerticallyBy);
                if (XSList_Target.Count == 0)
                {
                    MessageBox.Show("No cross sections found in model " + lblTargetModel.Text, "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {
                MessageBox.Show("Error discovering cross sections in model " + lblTargetModel.Text, "Processing Error", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            WriteLog("Discovered " + XSList_Target.Count + " Cross Sections in the Target Model");

            blnMyChange = false;  //  I need to do this so I can do what I want


            int NumberOfSections = 0;
            int NumberOfElements = 0;
            // Walks the source sections in the order XSList_Source yields them; NumberOfSections
            // and NumberOfElements total across all of them for the final message.
            foreach (CrossSectionData SourceXS_Data in SyncXSAddIn.XSList_Source)
            {
                WriteLog(SourceXS_Data.InternalStation.ToString("#0.000"));
                // Sections are paired by internal station through the target list's indexer; a
                // null result skips that source section.
                CrossSectionData TargetXS_Data = XSList_Target[SourceXS_Data.InternalStation];

                if (TargetXS_Data == null)  //  No Station in Target model mathcing Source
                {
                    WriteLog("    No Target Cross Section matching Source Cross Section");
                    continue;
                }

                WriteLog(SourceXS_Data.InternalStation.ToString("    Found matching target section"));

                // Target origin minus source origin: with source origin (100, 50) and target
                // origin (300, 50) each copied element moves by (200, 0).
                Bentley.Interop.MicroStationDGN.Point3d POriginDiff = Bentley.MicroStation.InteropServices.Utilities.ComApp.Point3dSubtract(ref TargetXS_Data.Origin, ref SourceXS_Data.Origin);

                //  Keep the bootom of the XS window inline.  If the Bottom/top are not the same, we must adjust.
                if (TargetXS_Data.BottomElevation != SourceXS_Data.BottomElevation)
                {
                    if (TargetXS_Data.VerticalScale != SourceXS_Data.VerticalScale)
                    {
                        // With bottom elevations 90 in the source and 100 in the target and a
                        // target vertical scale of 10, Y changes by (90 - 100) * 10 = -100.
                        POriginDiff.Y += (SourceXS_Data.BottomElevation - TargetXS_Data.BottomElevation) * TargetXS_Data.VerticalScale;
                    }
                    else
                    {
                        POriginDiff.Y += (SourceXS_Data.BottomElevation - TargetXS_Data.BottomElevation) * TargetXS_Data.VerticalScale; // Y += deltaE * VS
                    }
                }

                CrossSection SourceRoadway = null;

                if (TargetXS_Data.VerticalScale != SourceXS_Data.VerticalScale)
                {
                    SourceRoadway = FindCrossSectionByStation(SourceXS_Data.InternalStation);
                }

                // Counts every matched section, even one whose elements all fail to copy.
                NumberOfSections++;

                int NumberOfElementsInThisSection = 0;
                foreach (XSElementData ElementData in SourceXS_Data.ElementList)
                    {
                    try
                    {
                        // Each element is copied into the target, translated by POriginDiff and
                        // rewritten; it is not scaled. An exception on one element is swallowed so
                        // the rest of the section still copies, and only non-null copies are
                        // counted.
                        Bentley.Interop.MicroStationDGN.Element NewElement =
                            _TargetModel.CopyElement(ElementData.Element, null);

                        if (NewElement != null)
                        {
                            NewElement.Move(ref POriginDiff);
                            //  Re write element
                            NewElement.Rewrite();

                            NumberOfElements++;
                            NumberOfElementsInThisSection++;
                        }
                    }
                    catch { }
                }   //  Loop for all elements in teh XS

                // Differences between the two windows are only logged, after the copy, and do not
                // change where elements were placed.
                if ((TargetXS_Data.Origin.X != SourceXS_Data.Origin.X) || (TargetXS_Data.Origin.Y != SourceXS_Data.Origin.Y))
                {
                    WriteLog("    Source XS Window was at a different location than the Target XS Window");
                }

                if ((TargetXS_Data.LeftOffset != (SourceXS_Data.LeftOffset)) || (TargetXS_Data.RightOffset != (SourceXS_Data.RightOffset)))
                {
                    WriteLog("    Source XS Window Left and/or Right Offset was different than the Target XS Window");
                }

                if ((TargetXS_Data.TopElevation != (SourceXS_Data.TopElevation)) ||
                    (TargetXS_Data.BottomElevation != SourceXS_Data.BottomElevation))
                {
                    WriteLog("    Source XS Window Top and/or Bottom Elevation was different than the Target XS Window");
                }

                if (TargetXS_Data.VerticalScale != SourceXS_Data.VerticalScale)
                {
                    WriteLog("    Source XS Window Vertical Scale was different than the Target XS Window");
                }

                WriteLog("    Copied " + NumberOfElementsInThisSection + " Elements to Section");
            }       //  For Each SourceXS_Data


            //  Show Results to User
            TimeSpan TimeDifference = DateTime.Now - StartTime;
            // The log lives in the active design file's folder, the same path WriteLog uses.
            MessageBox.Show(NumberOfElements.ToString() + " Elements copied from " + NumberOfSections.ToString() +
                " Sections in " + TimeDifference.ToString() + "\r\n\r\nLog file written to " + Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveDesignFile.Path
                , "SyncXS Complete", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
        #region Helper Functions
        /// <summary>
        /// Walks every cross-section set from the SDK and returns the first section whose station
        /// is within 0.001 of the value, or null when none is.
        /// </summary>
        private Bentley.InRoads.Sdk.CrossSection.CrossSection FindCrossSectionByStation(double StationValue)
        {
            foreach (CrossSectionSet CrossSectionRoadway in Bentley.InRoads.Sdk.SdkManager.CrossSections)
            {
                while (CrossSectionRoadway.MoveNext())
                {
                    Bentley.InRoads.Sdk.CrossSection.CrossSection CrossSections = (Bentley.InRoads.Sdk.CrossSection.CrossSection)CrossSectionRoadway.Current;
                    if (Math.Abs(CrossSections.InternalStation - StationValue) < 0.001) { return CrossSections; }
                }
            }
            return null;
        }

        /// <summary>
        /// Serializes appends to the log file within this process.
        /// </summary>
        private static readonly object _syncObject = new object();
        /// <summary>
        /// Sends each message to the debug output, the console and a file in the active design
        /// file's folder named after the calling assembly plus a four-digit year and two-digit
        /// month and day, so an assembly file Name.dll writes to Name_YYYYMMDD.log. Each file line
        /// starts with the local time in the universal sortable ("u") format. Errors inside the try
        /// block are written to debug output only, so a failed write does not stop the caller.
        /// </summary>
        public static void WriteLog(string sMessage)
        {

            #region Write Message to DebugView OR VS' debug output window (can be switched in properties Application/config settings)
            System.Diagnostics.Debug.WriteLine(sMessage);

            #endregion

            #region Write Message to Console (remember to enable in properties Application configuration settings
            System.Console.WriteLine(sMessage);
            #endregion

            #region Write to a log file

            // logging base dir can't be static as different datasource instances may change depending on active DGN file!?
            string LoggingBaseDir = Bentley.MicroStation.InteropServices.Utilities.ComApp.ActiveDesignFile.Path;

            // build the log file name.
            String LogFileName = string.Format("{3}_{0:D4}{1:D2}{2:D2}.log",
                                                        System.DateTime.Now.Year,
                                                        System.DateTime.Now.Month,
                                                        System.DateTime.Now.Day,
                                                        Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetCallingAssembly().Location));

            string FullLogFileName = System.IO.Path.Combine(LoggingBaseDir, LogFileName);

            if (!String.IsNullOrEmpty(FullLogFileName))
            {
                try
                {
                    lock (_syncObject)
                    {
                        using (StreamWriter SW = new StreamWriter(FullLogFileName, true))
                        {
                            SW.WriteLine(string.Format("{0:u}\t{1}", DateTime.Now, sMessage));
                        }
                    }
                }
                catch (Exception ex)
                {
                    System.Diagnostics.Debug.WriteLine(ex.Message);

                    // one place we can put a breakpoint for debugging on the "exact" message string that caused an exception scenario.
                    String ExceptionMsgString = String.Format("{0:u}\t{1}", DateTime.Now, sMessage);
                    System.Diagnostics.Debug.WriteLine("Message in error: " + ExceptionMsgString);
                }
                finally
                {
                }
            }
            #endregion
        }
        #endregion

        private void txtExpandHorizontally_Leave(object sender, EventArgs e)
        {
            double x = 0;
            // Invalid text is replaced with 0 when focus leaves; valid text is left as typed.
            if (!double.TryParse(txtExpandHorizontally.Text, out x))
            {
                txtExpandHorizontally.Text = "0";
            }
        }

        private void txtExpandVertically_Leave(object sender, EventArgs e)
        {
            double x = 0;
            // Same rule as the horizontal box.
            if (!double.TryParse(txtExpandVertically.Text, out x))
            {
                txtExpandVertically.Text = "0";
            }
        }

        private void chkExpandSearchRange_CheckedChanged(object sender, EventArgs e)
        {
            // The expansion fields are editable only while the checkbox is on; ProcessSections
            // also ignores them when it is off.
            lblHorizontally.Enabled = chkExpandSearchRange.Checked;
            txtExpandHorizontally.Enabled = chkExpandSearchRange.Checked;
            lblVertically.Enabled = chkExpandSearchRange.Checked;
            txtExpandVertically.Enabled = chkExpandSearchRange.Checked;
        }
    }
}
