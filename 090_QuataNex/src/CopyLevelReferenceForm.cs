/*
 * Runs a MicroStation dialog that lists the levels in use on the active model's displayed
 * reference attachments, lets the user move chosen levels into a process list, and copies the
 * visible elements on those levels from the attachments into the active model. On load,
 * LoadLevelData fills the logical-name and available-level lists from the COM attachment data, and
 * later changes funnel through ToggleControlsAndDisplayTotals, which re-enables buttons and
 * refreshes counts. Process-list items share one text layout: the logical name, a space, then the
 * level name in doubled quotes. GetLogicalAttachmentNames parses that layout back into a
 * per-attachment level map for CopyLevelProcessing. The process list can be saved to and loaded
 * from .mll text files with one item per line; an import sets levelsImported, which locks the
 * available list until the next copy reloads the data. Several helpers send LEVEL SET DISPLAY
 * key-ins and share the form's i, point and View fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;

using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.WinForms;

namespace QuataNex
{
    public partial class CopyLevelReferenceForm : Adapter
    {
        /// <summary>
        /// COM application handle set in the constructor; the attachment, level and view queries
        /// below go through it.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.Application dgnCOMApplication;
        /// <summary>
        /// Set to view index 1 by ProcessLevelSelections and ReferenceLevelOn before they change
        /// per-view level display.
        /// </summary>
        private Bentley.Interop.MicroStationDGN.View View;
        /// <summary>
        /// Read in LoadLevelData only to show the active design file's name in the read-only
        /// Filename box.
        /// </summary>
        private Bentley.DgnPlatformNET.DgnFile dgnFile;
        /// <summary>
        /// Built by appending a fixed relative folder to the _USTN_CONFIGURATION value;
        /// LevelListFileCheck passes it to File.Exists and File.Copy.
        /// </summary>
        private String FilePathSource = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_USTN_CONFIGURATION") + @"Organization-Civil\PELTELIN\VBA\Support\";
        /// <summary>
        /// Starts as the _DGNDIR folder; LevelListFileCheck replaces it with that folder plus
        /// LevelList.mll, and the import and save dialogs later use it as their InitialDirectory.
        /// </summary>
        private String FilePathDestination = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveWorkspace.ConfigurationVariableValue("_DGNDIR");
        /// <summary>
        /// LoadLevelData and ProcessLevelSelections append level IDs here. The shown code never
        /// clears it, so it grows with every reload, and repeats are removed only by the Distinct
        /// calls that read it.
        /// </summary>
        private List<int> levelListIDCollection = new();
        private List<String> referenceNameList = new();
        private List<String> mySearchStringCollection = new();
        /// <summary>
        /// Scratch values overwritten for each attachment; ReferenceName holds the attach name in
        /// LoadLevelData but the logical name in the level on/off helpers.
        /// </summary>
        private String ReferenceName, ModelName, LogicalName;
        /// <summary>
        /// logicalNameIsBlank is set once a displayed attachment lacks a logical name, and both
        /// load catch blocks test it. levelsImported is true after an .mll import and makes
        /// ToggleControlsAndDisplayTotals lock the available-level controls.
        /// </summary>
        private Boolean logicalNameIsBlank, levelsImported;
        /// <summary>
        /// i is shared: ProcessLevelSelections and ReferenceLevelOn use it as their loop counter,
        /// and textBoxAvailLevelsSearch_TextChanged reads its last value after its own loop.
        /// ViewIndex is 1 wherever it is set.
        /// </summary>
        private Int32 i, ViewIndex;
        /// <summary>
        /// Never assigned in this class, so each data point sent after a key-in uses the struct's
        /// default coordinates.
        /// </summary>
        private Point3d point;
        /// <summary>
        /// Per-item scratch for the match loops: the full list-box text, and the same text with
        /// seven leading characters removed and quotes trimmed.
        /// </summary>
        private String theLevelNameToProcessTrimmed, theLevelNameToProcess;

        public CopyLevelReferenceForm()
        {
            // Must run first, because the statements below touch controls that InitializeComponent
            // creates.
            InitializeComponent();
            _ = QuataNex.Instance();
            // Registers this Adapter form as a top-level window tied to the add-in object that
            // QuataNex.Instance() returns.
            base.AttachAsTopLevelForm(QuataNex.Instance(), true);
            dgnCOMApplication = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;

            // Set both list boxes to allow ctl + add and shift + select
            listBoxAvailableLevels.SelectionMode = SelectionMode.MultiExtended;
            // This overrides the MultiSimple mode set for both lists in the designer file.
            listBoxLevelsToProcess.SelectionMode = SelectionMode.MultiExtended;
        }

        /// <summary>
        /// Runs once when the form loads. It appends the assembly version to the title, makes sure
        /// LevelList.mll exists, then fills the lists. Any exception is reported in one message
        /// box, and the form is closed first if a blank logical name was found.
        /// </summary>
        private void CopyLevelReferenceForm_Load(object sender, EventArgs e)
        {
            try
            {
                // Get and display the version running in the version number in the title bar
                Text = string.Format("{0} (v{1})", Text, Assembly.GetExecutingAssembly().GetName().Version);
                // Must run before the dialogs are used, because it rewrites FilePathDestination
                // from a folder into the .mll file path that they read.
                LevelListFileCheck();
                // The wait cursor covers the attachment scan, and the finally block restores the
                // default cursor even if loading throws.
                Cursor.Current = Cursors.WaitCursor;
                LoadLevelData();
            }
            catch (Exception ex)
            {
                if (logicalNameIsBlank == true)
                {
                    Close();
                }
                MessageBox.Show("Unable to open application." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels - Something went wrong.", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        // Support Method
        private void LevelListFileCheck()
        {
            // If LevelList.mll is missing from the design-file folder, it is created empty and the
            // method returns. Otherwise the support path is handed to File.Copy, but only when
            // File.Exists reports it.
            String LevelListFile = "LevelList.mll";
            // Runs once per load; a second call would append the file name again to a path that
            // already ends in it.
            FilePathDestination = Path.Combine(FilePathDestination, LevelListFile);

            if (!File.Exists(FilePathDestination))
            {
                // File.Create returns an open stream; disposing it at once releases the handle so
                // that later dialogs and writers can open the file.
                File.Create(FilePathDestination).Dispose();
                return;
            }

            // Reached only when LevelList.mll already exists.
            if (File.Exists(FilePathSource))
                File.Copy(FilePathSource, FilePathDestination);

        }

        // Loads all attachments
        private void LoadLevelData()
        {
            // The file name comes from the managed session API, while the attachments below are
            // read through the COM objects.
            dgnFile = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile();
            txtBoxFileName.Text = @dgnFile.GetFileName();

            // Errors inside the scan are caught here instead of reaching the Load handler's catch,
            // and the control refresh after this block still runs.
            try
            {
                // The attachments read are those of the active model, so this body repeats once
                // for each model in the file that has at least one attachment; the Contains checks
                // below keep those repeats from adding duplicate items.
                foreach (ModelReference theModel in dgnCOMApplication.ActiveDesignFile.Models)
                {
                    if (theModel.Attachments.Count > 0)
                    {
                        foreach (Attachment attachment in dgnCOMApplication.ActiveModelReference.Attachments)
                        {
                            // Required for setting the logical name of the file;
                            if (String.IsNullOrEmpty(attachment.LogicalName))
                            {
                                MessageBox.Show("The Logical Name of the Reference File is not set. Please add the Logical Name for the attached Reference File.", "PELTELIN Copy Reference Levels - Something went wrong.", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                // The flag blocks the add branch below for this attachment and
                                // every later one, and Close asks the form to shut.
                                logicalNameIsBlank = true;
                                Close();
                            }

                            // Only attachments seen before any blank logical name get past this
                            // test.
                            if (!String.IsNullOrEmpty(attachment.LogicalName) && logicalNameIsBlank == false)
                            {
                                // Attachments with no attach name, or with display turned off, are
                                // skipped entirely.
                                if (!String.IsNullOrEmpty(attachment.AttachName) && attachment.DisplayFlag == true)
                                {
                                    ReferenceName = attachment.AttachName;
                                    ModelName = attachment.AttachModelName;
                                    LogicalName = attachment.LogicalName;

                                    // Add the Logical name to the LogicalList Box
                                    String sLogicalNameCollection = attachment.AttachName + "\\" + ModelName + "\\" + attachment.LogicalName + ",";
                                    // Example: attach name site.dgn, model Default and logical
                                    // name SITE give site.dgn\Default\SITE plus a trailing comma.
                                    // The split drops the empty piece after the comma, which
                                    // leaves one entry. The string always contains separators, so
                                    // this check passes.
                                    if (!string.IsNullOrWhiteSpace(sLogicalNameCollection))
                                    {
                                        //split the collected string by commas
                                        string[] sLNames = sLogicalNameCollection.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                        foreach (String sLName in sLNames)
                                        {
                                            if (!String.IsNullOrEmpty(sLName))
                                            {
                                                if (!listBoxLogicalNames.Items.Contains(sLName))
                                                {
                                                    //add each matching pattern that was found to panel list box
                                                    listBoxLogicalNames.Items.Add(sLName);
                                                }
                                            }
                                        }
                                        // Setting Sorted re-sorts the existing items and keeps
                                        // later additions in order.
                                        listBoxLogicalNames.Sorted = true;
                                    }

                                    // Add Levels used in attachment to the AvailableLevels List Box
                                    foreach (Level Level in attachment.Levels)
                                    {
                                        // The level's ID is appended again on every reload. The
                                        // inner loop runs once per distinct collected ID, but its
                                        // body depends only on the current level and attachment,
                                        // and the Contains test makes the repeats add nothing.
                                        levelListIDCollection.Add(Level.ID);
                                        foreach (Int32 item in levelListIDCollection.Distinct().ToList())
                                        {
                                            // Only levels that have elements in the attachment's
                                            // model are listed. Item text is the logical name, a
                                            // space and the level name in doubled quotes, e.g.
                                            // SITE ""Walls""; GetLogicalAttachmentNames and the
                                            // match loops parse this exact layout.
                                            if (Level.IsInUseWithinModel((ModelReference)attachment))
                                                if (!listBoxAvailableLevels.Items.Contains(attachment.LogicalName + " " + "\"\"" + Level.Name + "\"\""))
                                                    listBoxAvailableLevels.Items.Add(attachment.LogicalName + " " + "\"\"" + Level.Name + "\"\"");
                                        }
                                    }
                                    listBoxAvailableLevels.Sorted = true;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (logicalNameIsBlank == true)
                {
                    Close();
                }
                // Passes the MicroStation main window as the owner, so the message box opens over
                // it.
                MessageBox.Show(new Bentley.MstnPlatformNET.InteropServices.MicroStationWin32(), "Unable to load Level data." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels - Something went wrong.", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            // Runs even after a caught failure, so buttons and counts reflect whatever was loaded.
            ToggleControlsAndDisplayTotals();
        }

        // Select/Remove Items in ListBox
        private void MoveSelectedItems(ListBox listBoxFrom, ListBox listBoxTo)
        {
            // The guard checks only the first selected item; if it is already in the target,
            // nothing moves. Otherwise each pass takes SelectedItems[0], adds it to the target and
            // removes it from the source, which also drops it from the selection, so the loop ends
            // when nothing is left selected. Example: selecting B and D in A,B,C,D moves B, then
            // D, and leaves A,C.
            if (!listBoxTo.Items.Contains(listBoxFrom.SelectedItem))
            {
                while (listBoxFrom.SelectedItems.Count > 0)
                {
                    string tmp = (string)listBoxFrom.SelectedItems[0];
                    listBoxTo.Items.Add(tmp);
                    listBoxFrom.Items.Remove(tmp);
                    // Re-sorting on each pass keeps both lists in order.
                    listBoxTo.Sorted = true;
                    listBoxFrom.Sorted = true;
                }
            }
            // Only the count labels are refreshed here.
            ShowLabelTotals();
        }

        // Copy Level processing
        private void CopyLevelProcessing()
        {
            // Builds a map from logical name to chosen level names and collects every visible
            // element on those levels from each matching attachment. It then copies them all into
            // the active model, reports the count, empties all three lists and reloads them from
            // the file. Success and failure end in the same reset, so levelsImported is cleared
            // and the available list is unlocked either way.
            try
            {
                Cursor.Current = Cursors.WaitCursor;

                //Get a list of elements to copy
                List<Element> selectedElementsToCopy = new();
                // Element IDs as strings, so each element is copied at most once, even if several
                // attachments return the same ID.
                List<string> elementIdList = new();
                // Keys and level names in the map are lower-case, which is why the lookups below
                // lower-case the attachment's logical name and each element's level name.
                Dictionary<string, List<string>> logicalAttachmentNames = GetLogicalAttachmentNames();

                //Loop through each attachment
                foreach (Attachment attachment in Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.Attachments)
                {
                    //Check if the logical name is in the logical attachment name dictionary
                    if (logicalAttachmentNames.ContainsKey(attachment.LogicalName.ToLower()))
                    {
                        //Get the levels for the logical attachment name
                        List<string> logicalAttachmentNameLevels;
                        // Succeeds whenever ContainsKey did. Only visible elements of this
                        // attachment are scanned. An element is kept when its level is set, its
                        // lower-cased level name is in the chosen list, it comes from an
                        // attachment, and its ID string is not yet in elementIdList. Example: for
                        // key site with levels walls and doors, a visible element on level Walls
                        // is kept and one on Roads is not.
                        if (logicalAttachmentNames.TryGetValue(attachment.LogicalName.ToLower(), out logicalAttachmentNameLevels))
                        {
                            //Create the element scan criteria
                            ElementScanCriteria ElementScan = new ElementScanCriteriaClass();

                            //Include only visible elements
                            ElementScan.IncludeOnlyVisible();

                            //Scan the model reference elements based on the criteria to be built into an ElementEnumerator object
                            ElementEnumerator ElementEnumerator = attachment.Scan(ElementScan);

                            //Build the enumerator into a list of elements
                            Element[] FlatEmumeratorContents = ElementEnumerator.BuildArrayFromContents();
                            //Loop through all elements in the model reference
                            foreach (Element element in FlatEmumeratorContents)
                            {
                                //Get the only the elements with a defined level
                                //Check that the element level is not a null value
                                if (element.Level != null)
                                {
                                    //Check that we don't get the same element more than once and
                                    //that the element's level is within the logical attachment name level's list and
                                    //that the element is from the specified attachment
                                    if ((!elementIdList.Contains(element.ID.ToString())) && logicalAttachmentNameLevels.Contains(element.Level.Name.ToLower()) && element.IsFromAttachment == true)
                                    {
                                        //Save the element to a list for later
                                        selectedElementsToCopy.Add(element);
                                        //Save the id to the element id list to ensure that
                                        //we don't process this element again
                                        elementIdList.Add(element.ID.ToString());
                                    }
                                }
                            }

                            // This is the same checkbox that ToggleControlsAndDisplayTotals keeps
                            // checked while it is disabled (the process list is empty).
                            if (checkBoxTurnOffGlobalDisplay.Checked == true)
                            {
                                // For each chosen level, an OFF key-in scoped to the attachment's
                                // design-file name is sent first, then an ON key-in that names
                                // only the level. The names used are the lower-cased forms from
                                // the map.
                                foreach (String ThisLevelName in logicalAttachmentNameLevels)
                                {
                                    // Example: for design file site.dgn and level walls this
                                    // yields LEVEL SET DISPLAY OFF file:site.dgn walls.
                                    String TurnDisplayLevelOff = "LEVEL SET DISPLAY OFF file:" + attachment.DesignFile.Name + " " + ThisLevelName;
                                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin(TurnDisplayLevelOff);
                                    String TurnDisplayLevelOn = "LEVEL SET DISPLAY ON " + ThisLevelName;
                                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin(TurnDisplayLevelOn);
                                }
                            }
                        }
                    }
                }

                // Copying starts only after every attachment has been scanned and its display
                // key-ins sent.
                foreach (Element performCopyOnElement in selectedElementsToCopy)
                {
                    // Null goes in the second argument, and each call adds one copy of the
                    // referenced element to the active model.
                    Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.CopyElement(performCopyOnElement, null);
                }

                //Communicate to the user the results of the copy
                int ElementsCopied = selectedElementsToCopy.Count;
                // The count is of collected elements, one per distinct ID; DefaultDesktopOnly
                // shows the box on the default desktop.
                MessageBox.Show(ElementsCopied.ToString() + " elements have been copied. ", "PELTELIN Copy Reference Levels - Copy Completed.", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);

                // Clear Attachment Logical Name list box, Available Level List box and Level to Process List Box
                listBoxLogicalNames.Items.Clear();
                // The lists are emptied before LoadLevelData because it only adds missing entries;
                // otherwise the old process list would stay beside a refreshed available list.
                listBoxAvailableLevels.Items.Clear();
                listBoxLevelsToProcess.Items.Clear();

                // Set Look add 'Import Levels' button is enabled;
                levelsImported = false;

                // Repopulate lists with Available Level
                LoadLevelData();

            }
            catch (Exception ex)
            {
                // The same reset as on success follows, so a failed copy still unlocks the lists
                // and reloads them.
                MessageBox.Show("Unable to copy Level data." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels - Something went wrong.", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);

                // Clear Attachment Logical Name list box, Available Level List box and Level to Process List Box
                listBoxLogicalNames.Items.Clear();
                listBoxAvailableLevels.Items.Clear();
                listBoxLevelsToProcess.Items.Clear();

                // Set Look add 'Import Levels' button is enabled;
                levelsImported = false;

                // Repopulate lists with Available Level
                LoadLevelData();
            }
            finally
            {
                // Restores the cursor after both the success and the failure path.
                Cursor.Current = Cursors.Default;
            }
        }

        // Get all levels
        private Dictionary<string, List<string>> GetLogicalAttachmentNames()
        {
            // Each process-list item is lower-cased and split on double quotes. SITE ""Walls""
            // gives "site ", "", "walls", "", "", so index 0 trimmed is the key and index 2
            // trimmed is the level. An item needs at least two quote characters; with fewer there
            // is no index 2, the call throws, and CopyLevelProcessing's catch reports it.
            Dictionary<string, List<string>> logicalAttachmentNames = new();

            foreach (Object myObject in listBoxLevelsToProcess.Items)
            {
                string[] logicalNameAndLevels = myObject.ToString().ToLower().Split('"');
                string logicalName = logicalNameAndLevels[0].Trim();
                string levelName = logicalNameAndLevels[2].Trim();

                if (logicalNameAndLevels.Length > 0)
                {
                    // The first level for a logical name creates its list, and later levels are
                    // appended unless already present, so each list holds distinct names.
                    if (!logicalAttachmentNames.ContainsKey(logicalName))
                    {
                        List<string> levels = new();
                        levels.Add(levelName);
                        logicalAttachmentNames.Add(logicalName, levels);
                    }
                    else
                    {
                        List<string> retrievedLevelList;
                        if (logicalAttachmentNames.TryGetValue(logicalName, out retrievedLevelList) == true)
                        {
                            if (retrievedLevelList.Contains(levelName) == false)
                            {
                                retrievedLevelList.Add(levelName);
                            }
                        }
                    }
                }
            }
            // Empty when the process list is empty; no attachment then matches, and nothing is
            // copied.
            return logicalAttachmentNames;
        }

        // Use when only running specific Reference Levels
        private void AllLevelsOff()
        {
            // For every level in use in each attachment's model, it sends a display-off key-in, a
            // data point and a return to the default command, then marks the level frozen and
            // hidden through COM. The key-in is file: plus the logical name, a space, the level
            // name in doubled quotes, and one more quote.
            try
            {
                foreach (Attachment Attachment in dgnCOMApplication.ActiveModelReference.Attachments)
                {
                    ReferenceName = Attachment.LogicalName;
                    ModelName = Attachment.AttachModelName;

                    foreach (Level myLevel in Attachment.Levels)
                    {

                        if (myLevel.IsInUseWithinModel((ModelReference)Attachment))
                        {
                            dgnCOMApplication.CadInputQueue.SendCommand("LEVEL SET DISPLAY OFF file:" + ReferenceName + " " + "\"\"" + myLevel.Name + "\"\"" + "\"");
                            dgnCOMApplication.CadInputQueue.SendDataPoint(ref point, 1);
                            // Returns MicroStation to its default command, so the next level's
                            // key-in starts from a clean state.
                            dgnCOMApplication.CommandState.StartDefaultCommand();

                            myLevel.IsFrozen = true;
                            myLevel.IsDisplayed = false;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to turn OFF All Levels." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
            }
        }

        /// <summary>
        /// Counterpart of AllLevelsOff: it sends ON key-ins, unfreezes each in-use level and marks
        /// it displayed.
        /// </summary>
        private void AllLevelsOn()
        {
            try
            {
                foreach (Attachment Attachment in dgnCOMApplication.ActiveModelReference.Attachments)
                {
                    ReferenceName = Attachment.LogicalName;
                    ModelName = Attachment.AttachModelName;

                    foreach (Level Level in Attachment.Levels)
                    {
                        if (Level.IsInUseWithinModel((ModelReference)Attachment))
                        {
                            // This keyin text mirrors the OFF command that AllLevelsOff sends.
                            // The level properties below are set to match it.
                            dgnCOMApplication.CadInputQueue.SendCommand("LEVEL SET DISPLAY ON file:" + ReferenceName + " " + "\"\"" + Level.Name + "\"\"" + "\"");
                            dgnCOMApplication.CadInputQueue.SendDataPoint(ref point, 1);
                            dgnCOMApplication.CommandState.StartDefaultCommand();

                            Level.IsFrozen = false;
                            Level.IsDisplayed = true;
                        }
                    }
                    // Runs once per attachment, after that attachment's levels change, so the
                    // active file's level table is rewritten and all views redrawn before the next
                    // attachment.
                    dgnCOMApplication.ActiveDesignFile.Levels.Rewrite();
                    dgnCOMApplication.RedrawAllViews(MsdDrawingMode.msdDrawingModeNormal);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to turn ON All Levels." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
            }
        }

        /// <summary>
        /// Turns on display, in view 1 and globally, for each in-use attachment level whose name
        /// matches a process-list item, and redraws after each model of the file.
        /// </summary>
        private void ProcessLevelSelections()
        {
            // Views is indexed from 1 here, so this picks view window 1.
            ViewIndex = 1;
            View = dgnCOMApplication.ActiveDesignFile.Views[ViewIndex];

            foreach (Object myModel in dgnCOMApplication.ActiveDesignFile.Models)// myModel is a ModelReference
            {
                ModelReference modelReference = (ModelReference)myModel;
                foreach (Attachment attachment in dgnCOMApplication.ActiveModelReference.Attachments)
                {
                    foreach (Level myLevel in attachment.Levels)
                    {
                        levelListIDCollection.Add(myLevel.ID);
                        foreach (Int32 item in levelListIDCollection.Distinct().ToList())
                        {
                            if (myLevel.IsInUseWithinModel((ModelReference)attachment))
                            {
                                for (i = 0; i < listBoxLevelsToProcess.Items.Count; i++)
                                {
                                    // Split levels to only return level name without '""'
                                    theLevelNameToProcess = listBoxLevelsToProcess.Items[i].ToString();
                                    // Drops the first seven characters, then trims quotes from
                                    // both ends. Example: SITE ""Walls"" loses SITE, the space and
                                    // two quotes, which leaves Walls"", and trimming gives Walls.
                                    // The result equals the level name only when the logical name
                                    // is four to six characters long.
                                    theLevelNameToProcessTrimmed = listBoxLevelsToProcess.Items[i].ToString().Remove(0, 7).Trim( new Char[] { '"' } );

                                    if (myLevel.Name == theLevelNameToProcessTrimmed)
                                    {
                                        // The whole item text follows file:, e.g. file:SITE
                                        // ""Walls"" with one closing quote appended.
                                        dgnCOMApplication.CadInputQueue.SendCommand("LEVEL SET DISPLAY ON file:" + theLevelNameToProcess + "\"");
                                        dgnCOMApplication.CadInputQueue.SendDataPoint(ref point, 1);
                                        dgnCOMApplication.CommandState.StartDefaultCommand();

                                        // Sets display in the stored view as well as the level's
                                        // global display, and unfreezes the level.
                                        myLevel.set_IsDisplayedInView(View, true);
                                        myLevel.IsDisplayed = true;
                                        myLevel.IsFrozen = false;
                                    }
                                }
                            }
                        }
                    }
                }
                // Redraws once per model of the file, after all attachments have been processed.
                dgnCOMApplication.RedrawAllViews(MsdDrawingMode.msdDrawingModeNormal);
            }
        }

        // This will turn on Reference Levels and turn off Global Display
        private void ReferenceLevelOn()
        {
            // Turns every in-use level of each attachment on, in view 1 and globally. When the
            // checkbox is checked, a level whose name matches a process-list item is then turned
            // straight back off, so the chosen levels end up hidden and the others shown.
            try
            {
                ViewIndex = 1;
                View = dgnCOMApplication.ActiveDesignFile.Views[ViewIndex];

                foreach (Object myModel in dgnCOMApplication.ActiveDesignFile.Models)// myModel is a ModelReference
                {
                    ModelReference modelReference = (ModelReference)myModel;

                    foreach (Attachment Attachment in dgnCOMApplication.ActiveModelReference.Attachments)
                    {
                        ReferenceName = Attachment.LogicalName;
                        ModelName = Attachment.AttachModelName;

                        foreach (Level myLevel in Attachment.Levels)
                        {
                            if (myLevel.IsInUseWithinModel((ModelReference)Attachment))
                            {
                                dgnCOMApplication.CadInputQueue.SendCommand("LEVEL SET DISPLAY ON file:" + ReferenceName + " " + "\"\"" + myLevel.Name + "\"\"" + "\"");
                                dgnCOMApplication.CadInputQueue.SendDataPoint(ref point, 1);
                                dgnCOMApplication.CommandState.StartDefaultCommand();

                                myLevel.set_IsDisplayedInView(View, true);
                                myLevel.IsDisplayed = true;
                                myLevel.IsFrozen = false;

                                // Checked for each level after that level has been turned on; the
                                // match uses the same seven-character strip as
                                // ProcessLevelSelections.
                                if (checkBoxTurnOffGlobalDisplay.Checked == true)
                                {
                                    for (i = 0; i < listBoxLevelsToProcess.Items.Count; i++)
                                    {
                                        // Split levels to only return level name without '""'
                                        theLevelNameToProcess = listBoxLevelsToProcess.Items[i].ToString();
                                        theLevelNameToProcessTrimmed = listBoxLevelsToProcess.Items[i].ToString().Remove(0, 7).Trim( new Char[] { '"' } );

                                        if (myLevel.Name == theLevelNameToProcessTrimmed)
                                        {
                                            dgnCOMApplication.CadInputQueue.SendCommand("LEVEL SET DISPLAY OFF file:" + theLevelNameToProcess + "\"");
                                            dgnCOMApplication.CadInputQueue.SendDataPoint(ref point, 1);
                                            dgnCOMApplication.CommandState.StartDefaultCommand();

                                            myLevel.set_IsDisplayedInView(View, false);
                                            myLevel.IsDisplayed = false;
                                            myLevel.IsFrozen = true;

                                        }
                                    }

                                }
                            }
                        }
                    }
                    // Redraws once for each model of the file.
                    dgnCOMApplication.RedrawAllViews(MsdDrawingMode.msdDrawingModeNormal);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to turn on Reference Level." + "\n\n Error: " + ex.InnerException, "PELTELIN Copy Reference Levels", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
            }
        }

        // Support Method - Collection of logic to enable and disable controls
        private void ToggleControlsAndDisplayTotals()
        {
            // Enabling and Disabling Move/Remove from process list controls and buttons
            buttonAddToProcess.Enabled = listBoxAvailableLevels.SelectedItems.Count > 0;
            // Called after loading, importing and every selection change in either list, so these
            // rules are re-evaluated on each of those events.
            buttonRemoveFromProcess.Enabled = listBoxLevelsToProcess.SelectedItems.Count > 0;
            buttonSaveSettings.Enabled = listBoxLevelsToProcess.Items.Count > 0;
            buttonCopy.Enabled = listBoxLevelsToProcess.Items.Count > 0;

            // Enabling and Disabling Ref Level Options/Buttons and default Global Display to Checked
            if (!checkBoxTurnOffGlobalDisplay.Enabled)
                checkBoxTurnOffGlobalDisplay.CheckState = CheckState.Checked;
            // The order matters: the disabled state is tested before Enabled is recomputed.
            // Whenever the process list was empty, the box is checked again before it becomes
            // enabled. Example: list empty, box disabled and checked; adding one item enables it
            // while it is still checked.
            checkBoxTurnOffGlobalDisplay.Enabled = listBoxLevelsToProcess.Items.Count > 0;
            textBoxAvailLevelsSearch.Enabled = listBoxAvailableLevels.Items.Count > 0;

            // Enabling and Disabling listbox and textbox controls
            // if levels are imported
            if (levelsImported == true)
            {
                // An import locks the available list, its search box, Remove and Save, overriding
                // the values set above. Copy and Import stay usable for the imported list.
                listBoxAvailableLevels.Enabled = false;
                textBoxAvailLevelsSearch.Enabled = false;
                buttonRemoveFromProcess.Enabled = false;
                buttonSaveSettings.Enabled = false;
            }
            else // levels are not imported
            {
                // Both controls are re-enabled here whether or not the available list has items.
                listBoxAvailableLevels.Enabled = true;
                textBoxAvailLevelsSearch.Enabled = true;
            }

            // Show Labels
            ShowLabelTotals();
            AvailableLevelsSelectionsCount();
        }

        // Support Method - Show Total
        private void ShowLabelTotals()
        {
            // Example: three available items and one queued item show 3 item(s) and 1 item(s).
            labelAvialableLevelsTotal.Text = listBoxAvailableLevels.Items.Count.ToString() + " item(s)";
            labelLevelsToProcessTotal.Text = listBoxLevelsToProcess.Items.Count.ToString() + " item(s)";
        }

        // Support Method - Show Selections
        private void AvailableLevelsSelectionsCount()
        {
            // The count label appears only when something is selected; otherwise the selection is
            // cleared and the label hidden.
            if (listBoxAvailableLevels.SelectedItems.Count > 0)
            {
                labelALSelectedItems.Visible = true;
                labelALSelectedItems.Text = listBoxAvailableLevels.SelectedItems.Count.ToString() + " item(s) selected.";
            }
            else
            {
                listBoxAvailableLevels.SelectedItems.Clear();
                labelALSelectedItems.Visible = false;
            }
        }

        // Add Item to Process
        private void buttonAddToProcess_Click(object sender, EventArgs e)
        {
            // Moves items from the available list to the process list.
            MoveSelectedItems(listBoxAvailableLevels, listBoxLevelsToProcess);
        }

        // Remove Item from Process
        private void buttonRemoveFromProcess_Click(object sender, EventArgs e)
        {
            MoveSelectedItems(listBoxLevelsToProcess, listBoxAvailableLevels);
        }

        // Copy Levels
        private void buttonCopy_Click(object sender, EventArgs e)
        {
            // Only Yes starts the copy; any other answer leaves the lists as they are.
            DialogResult dialogResult = MessageBox.Show("Are you sure you want to copy your selection(s)?", "PELTELIN Copy Reference Levels - Confirm", MessageBoxButtons.YesNo);
            if (dialogResult == DialogResult.Yes)
            {
                CopyLevelProcessing();
            }
        }

        // Import Levels
        private void buttonImportLevels_Click(object sender, EventArgs e)
        {
            // The using block disposes the dialog once it closes.
            using (OpenFileDialog openFileDialog = new())
            {
                // After load this is the LevelList.mll path in the design-file folder.
                openFileDialog.InitialDirectory = FilePathDestination;
                openFileDialog.Filter = "Level Files (*.MLL)|*.MLL";
                if (openFileDialog.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        // The list is cleared before the file is opened, so a read error leaves
                        // the process list empty.
                        listBoxLevelsToProcess.Items.Clear();

                        List<string> mllList1 = new();
                        using (StreamReader reader = new(openFileDialog.OpenFile()))
                        {
                            String readInLevel;
                            // Reading stops at end of file or at the first blank or
                            // whitespace-only line, so any lines after a blank one are ignored.
                            // Each line must follow the SITE ""Walls"" layout for the copy step to
                            // parse it.
                            while (!String.IsNullOrWhiteSpace(readInLevel = reader.ReadLine()))
                            {
                                if (!String.IsNullOrWhiteSpace(readInLevel))
                                {
                                    listBoxLevelsToProcess.Items.Add(readInLevel);
                                }
                                // These steps run after each line is read, not once per file, so
                                // the import lock takes effect with the first line. An empty file
                                // adds nothing and leaves levelsImported unchanged.
                                levelsImported = true;
                                listBoxAvailableLevels.ClearSelected();
                                textBoxAvailLevelsSearch.Clear();
                                ToggleControlsAndDisplayTotals();
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Error: Cannot read file from location, error: " + ex.InnerException, "PELTELIN Copy Reference Levels - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
                    }
                }
            }
        }

        // Save Settings
        private void buttonSaveSettings_Click(object sender, EventArgs e)
        {
            // The loop body runs at most once because both branches return; with an empty process
            // list nothing happens.
            try
            {
                while (listBoxLevelsToProcess.Items.Count > 0)
                {
                    // A new dialog opens each time, starting at the LevelList.mll path.
                    SaveFileDialog saveFileDialog = new()
                    {
                        InitialDirectory = FilePathDestination,
                        Filter = "MLL File (*.MLL)|*.MLL"
                    };

                    if (saveFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        // Write each item to the selected file
                        using (StreamWriter writer = new(saveFileDialog.FileName, false)) // Set to false to overwrite existing file
                        {
                            // Items are written one per line in list order, in the same text that
                            // the import reads back.
                            foreach (Object myObject in listBoxLevelsToProcess.Items)
                            {
                                writer.Write(myObject.ToString() + Environment.NewLine);
                            }
                        }
                        MessageBox.Show("Level File Saved", "PELTELIN Copy Reference Levels - Saved", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
                        return;
                    }
                    else
                    {
                        // Cancelling the save dialog sets the form's own DialogResult to Cancel.
                        DialogResult = DialogResult.Cancel;
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Error: Cannot save file to location, error: " + ex.InnerException, "PELTELIN Copy Reference Levels - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly);
            }
        }

        // Close
        private void buttonClose_Click(object sender, EventArgs e)
        {
            // Closes Form.ActiveForm, the application's currently active form, rather than naming
            // this instance.
            Form.ActiveForm.Close();
        }

        // ListBox Selections Changes
        private void listBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Both level lists share this handler, so a selection change in either one re-runs the
            // control rules.
            ToggleControlsAndDisplayTotals();
        }

        // Allow text search
        private void textBoxAvailLevelsSearch_TextChanged(object sender, EventArgs e)
        {
            // Selects every available item whose text contains the search text, ignoring case, and
            // deselects the rest. The found label is rewritten after each item, so its last value
            // is the total. Example: searching wal over SITE ""Walls"" and SITE ""Roads"" selects
            // only the first and shows 1 item(s) found.
            String countNumber = "";

            // Deselect items
            listBoxAvailableLevels.SelectedItems.Clear();

            for (var i = 0; i < listBoxAvailableLevels.Items.Count; i++)
            {
                // An empty search text is found at index 0 of every item, so clearing the box
                // first selects everything, and the block after the loop then clears the
                // selection.
                if (listBoxAvailableLevels.Items[i].ToString().IndexOf(textBoxAvailLevelsSearch.Text, StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    // Select Available Levels list box items
                    listBoxAvailableLevels.SetSelected(i, true);

                    // Turn Label visible and get counts and show selections
                    countNumber = listBoxAvailableLevels.SelectedItems.Count.ToString();
                    labelItemsFound.Visible = true;
                    labelItemsFound.Text = countNumber.ToString() + " item(s) found.";
                }
                else
                {
                    // Deselect Available Levels list box items
                    listBoxAvailableLevels.SetSelected(i, false);

                    // Turn Label visible and get counts and show selections
                    countNumber = listBoxAvailableLevels.SelectedItems.Count.ToString();
                    labelItemsFound.Visible = true;
                    labelItemsFound.Text = countNumber.ToString() + " item(s) found.";
                }
            }

            // Clear Available Level ListBox when 'x' is clicked
            if (String.IsNullOrEmpty(textBoxAvailLevelsSearch.Text))
            {
                // After the loop, i refers to the form's field, which is 0 unless
                // ProcessLevelSelections or ReferenceLevelOn last set it; the range check keeps
                // SetSelected from throwing.
                if (i >= 0 && i < listBoxAvailableLevels.Items.Count)
                    listBoxAvailableLevels.SetSelected(i, false);
                listBoxAvailableLevels.ClearSelected();
                // Hides the count once the search is cleared.
                labelItemsFound.Visible = false;
            }
        }

        // Available Levels TxxtBox Default placeholder text
        private void textBoxAvailLevelsSearch_Enter(object sender, EventArgs e)
        {
            // The placeholder is removed only when the list has items; setting Text to empty
            // raises TextChanged, which clears the selection and hides the found label.
            if (listBoxAvailableLevels.Items.Count > 0)
            {
                listBoxAvailableLevels.ClearSelected();
                if (textBoxAvailLevelsSearch.Text == "Search Available Levels")
                {
                    textBoxAvailLevelsSearch.Text = "";
                    textBoxAvailLevelsSearch.ForeColor = Color.Black;
                }
            }
        }


        private void textBoxAvailLevelsSearch_Leave(object sender, EventArgs e)
        {
            // Leaving the box always drops the search selection.
            listBoxAvailableLevels.ClearSelected();
            if (textBoxAvailLevelsSearch.Text == "")
            {
                // Restoring the placeholder raises TextChanged, which searches for the placeholder
                // text and shows the label; that is why the label is hidden after this line.
                textBoxAvailLevelsSearch.Text = "Search Available Levels";
                textBoxAvailLevelsSearch.ForeColor = Color.DarkSlateGray;
                labelItemsFound.Visible = false;
            }
        }

        // Add About link
        private void AboutLinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // TopMost keeps the About box above other windows, and ShowDialog blocks until it is
            // closed.
            AboutBox aboutBox = new()
            {
                TopMost = true
            };
            aboutBox.ShowDialog();
        }
    }
}
