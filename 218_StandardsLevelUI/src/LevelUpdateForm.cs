/*
 * Compares the levels in the active DGN file with a standards lookup XML and either only reports
 * the differences or also applies them. A run first calls clearBadLevels, which marks file levels
 * missing from the XML for deletion, then makes repeated passes over the active XML levels,
 * sorting each into error, add or edit rows kept as ReportData. In Update mode each pass changes
 * the file through AddEditLevel and the level delete keyin, and passes repeat while anything
 * changed. The finished rows go to the ListView, and buttonSave_Click writes that ListView to an
 * .xlsx workbook, so Save only has data after Run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using System.Runtime.Versioning;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Standards.Xml.Data;
using PELTELIN.CADD.Standards.Xml.Serialization;
using LevelAddEdit;
using ClosedXML.Excel;
using System.Diagnostics;
using System.Reflection;

namespace StandardsLevelUI
{
    public partial class LevelUpdateForm : Form
    {
        /// <summary>
        /// Built once, when the type is first used, by joining the configuration variable's value
        /// and the subfolder with plain concatenation, so the variable's value must already end
        /// with a path separator.
        /// </summary>
        public static string organizationCivilFolder = ConfigurationManager.GetVariable("_USTN_CUSTOM_CONFIGURATION") + @"Organization-Civil\";

        /// <summary>
        /// InitializeComponent creates the controls and attaches their handlers; Run and Save start
        /// disabled and Report starts checked.
        /// </summary>
        public LevelUpdateForm()
        {
            InitializeComponent();
        }
        /// <summary>
        /// One row of the run report. Every field starts as an empty string, so columns a case does
        /// not fill show blank in the ListView and workbook. Changed values are written as
        /// "new&gt;&gt;Replaces&gt;&gt;old".
        /// </summary>
        private class ReportData
        {
            public string type { get; set; } = string.Empty;
            public string levelName { get; set; } = string.Empty;
            public string levelCode { get; set; } = string.Empty;
            public string lineStyleCode { get; set; } = string.Empty;
            public string lineStyleName { get; set; } = string.Empty;
            public string color { get; set; } = string.Empty;
            public string lineWeight { get; set; } = string.Empty;
            public string description { get; set; } = string.Empty;
            public string plot { get; set; } = string.Empty;
            public string materialName { get; set; } = string.Empty;

            public ReportData()
            {
            }
        }
        /// <summary>
        /// Removes the first row whose levelName equals the given level's name, then stops. On
        /// later passes this lets the caller replace a level's earlier row with a new one instead
        /// of adding a second row. If no row matches, the list is unchanged.
        /// </summary>
        private void updateReportList(List<ReportData> fullReport, LevelData xmlLevelData)
        {
            int repLocation = 0;
            foreach (ReportData rep in fullReport)
            {
                if (rep.levelName == xmlLevelData.levelName)
                {
                    // The break right after RemoveAt ends the foreach before the changed list is
                    // enumerated again.
                    fullReport.RemoveAt(repLocation);
                    break;
                }
                repLocation++;
            }
        }
        /// <summary>
        /// Finds levels in the active file whose name appears on no XML level with a non-empty
        /// name, and whose level code is not 0. Each is returned as ("Level Deleted", "", name); in
        /// Update mode a level delete keyin is also queued for it. Returns null after showing a
        /// message box if reading the XML or the level cache throws.
        /// </summary>
        private List<Tuple<string, string, string>> clearBadLevels()
        {
            List<Tuple<string, string, string>> fullReport = new List<Tuple<string, string, string>>();
            // The wait cursor is reset in the finally block, so it is restored on both the return
            // path and the error path.
            Cursor.Current = Cursors.WaitCursor;
            DgnFile dgnFile = Session.Instance.GetActiveDgnFile();
            FileLevelCache levels = Session.Instance.GetActiveDgnFile().GetLevelCache();
            CADDStandardsXmlSerializer xmlSer = new CADDStandardsXmlSerializer();

            try
            {
                // Deserialization runs inside the try, so its exceptions show the message box below.
                CADDStandardsLookupXmlData standardsLookupXmlData = xmlSer.DeserializeStandardsLookupXmlFile(textBoxSelectedFolder.Text);
                List<CADDStandardsLookupXmlData.LevelXmlData> xmlData = standardsLookupXmlData.Levels.LevelsList.Where(item => item.ConnectLevelXmlData.LevelName != "").ToList();
                List<LevelHandle> lvlHandle = new List<LevelHandle>();
                // Each file level is checked against the whole XML list, inactive entries
                // included, so a level that is inactive in the XML is never picked for deletion
                // here.
                foreach (LevelHandle level in levels.GetHandles())
                {
                    // Counts XML levels whose name matches exactly, with no trimming or case
                    // folding; a count of 0 makes the level a candidate.
                    int lvlCount = standardsLookupXmlData.Levels.LevelsList.Where(item => item.ConnectLevelXmlData.LevelName != "" && item.ConnectLevelXmlData.LevelName == level.Name).Count();
                    if (lvlCount < 1)
                    {
                        // Levels with code 0 are kept whatever their name.
                        if (level.LevelCode != 0)
                        {
                            lvlHandle.Add(level);
                        }
                    }
                }
                foreach (var item in lvlHandle)
                {
                    // This one level name is left in the file and left out of the report even when
                    // the XML does not list it.
                    if (item.DisplayName != "_CIVIL_CONSTRUCTION")
                    {
                        fullReport.Add(new Tuple<string, string, string>("Level Deleted", "", item.DisplayName));
                        // In Report mode only the report entry is made. In Update mode the
                        // deletion goes through the MicroStation input queue as a keyin, with the
                        // name in double quotes so names with spaces stay one argument.
                        if (radioButtonEdit.Checked)
                            Utilities.ComApp.CadInputQueue.SendKeyin(@"level delete """ + item.DisplayName + @"""");
                    }
                }

                return fullReport;

            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable To Delete Levels!\n\nError: " + ex.Message, @"Standards Level Updater", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                // The caller treats null as "no deletion rows" and carries on with the add/edit
                // part.
                return null;
            }
            finally
            {
                // Always runs, whether the method returned a list or null.
                Cursor.Current = Cursors.Default;
            }
        }

        public void LevelUpdateForm_Load(object sender, EventArgs e)
        {
            // Puts the executing assembly's version in the title; if Version is null the
            // null-conditional yields null and the title ends in "(v)".
            this.Text = @"Standards Level Updater - (v" + Assembly.GetExecutingAssembly().GetName().Version?.ToString() + ")";
        }
        private void ButtonFolderSelect_Click(object sender, EventArgs e)
        {
            // The dialog opens in the standards data folder under the configuration folder; its
            // filter allows only .xml files.
            openFileDialog.InitialDirectory = organizationCivilFolder + "PELTELIN\\StandardsData";
            var result = openFileDialog.ShowDialog();
            if (result == DialogResult.OK) // Test result.
            {
                string selectedDirectory = openFileDialog.FileName;
                // The variable holds the chosen file's path. Setting the text fires
                // textBoxSelectedFolder_TextChanged, which enables Run when the file exists.
                textBoxSelectedFolder.Text = selectedDirectory;
            }
        }
        /// <summary>
        /// Runs the comparison and fills the ListView. The XML is read here a second time, after
        /// clearBadLevels, and any exception during the add/edit part shows one message box and
        /// leaves the ListView without columns.
        /// </summary>
        private void buttonRun_Click(object sender, EventArgs e)
        {
            // Clear removes both items and columns, so the columns are added again further down on
            // every run.
            listView.Clear();
            List<ReportData> fullReport = new List<ReportData>();

            // Deletion candidates are collected first, so in Update mode their keyins are queued
            // before any level is added or edited.
            List<Tuple<string, string, string>> badLevels = clearBadLevels();

            if (badLevels != null)
            {
                foreach (Tuple<string, string, string> report in badLevels)
                {
                    ReportData data = new ReportData();
                    // Only the level name (Item3) is kept; the tuple's "Level Deleted" text is
                    // replaced by this type.
                    data.type = "To Be Deleted";
                    data.levelName = report.Item3;
                    fullReport.Add(data);
                }
            }

            try
            {
                Cursor.Current = Cursors.WaitCursor;
                DgnFile dgnFile = Session.Instance.GetActiveDgnFile();
                FileLevelCache levels = Session.Instance.GetActiveDgnFile().GetLevelCache();
                CADDStandardsXmlSerializer xmlSer = new CADDStandardsXmlSerializer();
                CADDStandardsLookupXmlData standardsLookupXmlData = xmlSer.DeserializeStandardsLookupXmlFile(textBoxSelectedFolder.Text);

                // Keeps only XML levels that have a non-empty name and are not inactive; every
                // later pass works on this same list.
                List<CADDStandardsLookupXmlData.LevelXmlData> xmlData = standardsLookupXmlData.Levels.LevelsList.Where(item => item.ConnectLevelXmlData.LevelName != "" && item.Inactive == false).ToList();

                int totalCountAdd = 0;
                int totalCountEdit = 0;
                int errorRunCount = 0;
                // Each pass walks every XML level. In Update mode a pass that added or edited
                // anything is followed by another, because a level can depend on one created later
                // in the same pass; the loop ends when a pass changes nothing.
                do
                {
                    //used for running the process mulitple times to resove errors
                    totalCountAdd = 0;
                    totalCountEdit = 0;

                    foreach (var xmlLevelData in xmlData)
                    {
                        if (xmlLevelData.Inactive == false)
                        {
                            LevelData xmlLevelDataConvert = new LevelData();
                            xmlLevelDataConvert.levelCode = xmlLevelData.ConnectLevelXmlData.LevelNumber;
                            xmlLevelDataConvert.levelName = xmlLevelData.ConnectLevelXmlData.LevelName;
                            xmlLevelDataConvert.lineStyleName = xmlLevelData.ConnectLevelXmlData.LineStyle;
                            // The line style number is looked up with the name as read from the
                            // XML, before the Trim below.
                            xmlLevelDataConvert.lineStyleCode = LineStyleManager.GetNumberFromName(xmlLevelDataConvert.lineStyleName, dgnFile);
                            xmlLevelDataConvert.color = (uint)xmlLevelData.ConnectLevelXmlData.ColorIndex;
                            xmlLevelDataConvert.lineWeight = (uint)xmlLevelData.ConnectLevelXmlData.LineWeight;
                            xmlLevelDataConvert.description = xmlLevelData.Description;
                            xmlLevelDataConvert.plot = xmlLevelData.Plot;
                            xmlLevelDataConvert.materialName = xmlLevelData.MsLevelXmlData.MaterialName;

                            // Name, line style name and description are trimmed so that stray
                            // spaces in the XML do not count as differences when compared with the
                            // file.
                            xmlLevelDataConvert.levelName = xmlLevelDataConvert.levelName.Trim();
                            xmlLevelDataConvert.lineStyleName = xmlLevelDataConvert.lineStyleName.Trim();
                            xmlLevelDataConvert.description = xmlLevelDataConvert.description.Trim();

                            ReportData data1 = new ReportData();
                            // Only line style codes 0 to 7 pass this check; any higher number is
                            // reported as a missing line style and the level is not added or
                            // edited.
                            if (xmlLevelDataConvert.lineStyleCode > 7)
                            {
                                data1.type = "XML Error: Line Style not found";
                                data1.levelName = xmlLevelDataConvert.levelName;
                                data1.lineStyleName = xmlLevelDataConvert.lineStyleName;
                                // Error rows are added only on the first pass, so later passes do
                                // not repeat them.
                                if (errorRunCount == 0)
                                    fullReport.Add(data1);
                            }
                            else if (xmlLevelDataConvert.color < 0 || xmlLevelDataConvert.color > 255)
                            {
                                // Reached when the color index is above 255; the bad value is
                                // shown in the line style name column.
                                data1.type = "XML Error: Line Color Not Found";
                                data1.levelName = xmlLevelDataConvert.levelName;
                                data1.lineStyleName = Convert.ToString(xmlLevelDataConvert.color);
                                if (errorRunCount == 0)
                                    fullReport.Add(data1);
                            }
                            else if (xmlLevelDataConvert.lineWeight < 0 || xmlLevelDataConvert.lineWeight > 31)
                            {
                                // Reached when the line weight is above 31; the value is shown in
                                // the line style name column as well.
                                data1.type = "XML Error: Line Weight Not Found";
                                data1.levelName = xmlLevelDataConvert.levelName;
                                data1.lineStyleName = Convert.ToString(xmlLevelDataConvert.lineWeight);
                                if (errorRunCount == 0)
                                    fullReport.Add(data1);
                            }
                            else
                            {
                                //hold onto level code in case it is existing
                                LevelHandle exLevel = levels.GetLevelByName(xmlLevelData.ConnectLevelXmlData.LevelName, true);
                                // A level with the XML name already exists, so this is a possible
                                // edit; otherwise it is a possible add.
                                if (exLevel != null && exLevel.IsValid == true)
                                {
                                    // The existing level's settings are copied into a LevelData
                                    // with the same fields as the XML side, so the two can be
                                    // compared field by field.
                                    LevelData exLevelConvert = new LevelData();
                                    exLevelConvert.levelCode = (int)exLevel.LevelCode;
                                    exLevelConvert.levelName = exLevel.Name;
                                    exLevelConvert.lineStyleCode = exLevel.GetByLevelLineStyle().Style;
                                    exLevelConvert.lineStyleName = LineStyleManager.GetStringFromNumber(exLevelConvert.lineStyleCode, dgnFile);
                                    exLevelConvert.color = exLevel.GetByLevelColor().Color;
                                    exLevelConvert.lineWeight = exLevel.ByLevelWeight;
                                    exLevelConvert.description = exLevel.Description;
                                    exLevelConvert.plot = exLevel.Plot;
                                    exLevelConvert.materialName = exLevel.GetByLevelMaterial().ToString();

                                    // No row is written when all nine fields match, so levels that
                                    // already agree with the XML never appear in the report.
                                    if (xmlLevelDataConvert.levelCode != exLevelConvert.levelCode || xmlLevelDataConvert.levelName != exLevelConvert.levelName ||
                                        xmlLevelDataConvert.lineStyleCode != exLevelConvert.lineStyleCode ||
                                        xmlLevelDataConvert.lineStyleName != exLevelConvert.lineStyleName ||
                                        xmlLevelDataConvert.color != exLevelConvert.color ||
                                        xmlLevelDataConvert.lineWeight != exLevelConvert.lineWeight ||
                                        xmlLevelDataConvert.description != exLevelConvert.description ||
                                        xmlLevelDataConvert.plot != exLevelConvert.plot ||
                                        xmlLevelDataConvert.materialName != exLevelConvert.materialName)
                                    {
                                        ReportData data11 = new ReportData();
                                        // A changed level number has to be checked first, because
                                        // another level may already use the new number.
                                        if (exLevelConvert.levelCode != xmlLevelDataConvert.levelCode)
                                        {
                                            // The existing level's code differs from the XML one,
                                            // so a valid level found by the XML code is a
                                            // different level, and the edit cannot be made.
                                            if (levels.GetLevelByCode((LevelCode)xmlLevelDataConvert.levelCode, true).IsValid == true)
                                            {
                                                data11.type = "Edit: Number Already Used";
                                                data11.levelName = xmlLevelDataConvert.levelName;
                                                data11.levelCode = xmlLevelDataConvert.levelCode.ToString();
                                                // From the second pass on, the level's earlier row
                                                // is removed before the new one is added, so each
                                                // level ends with only its latest row.
                                                if (errorRunCount > 0)
                                                    updateReportList(fullReport, xmlLevelDataConvert);
                                                fullReport.Add(data11);
                                            }
                                            else
                                            {
                                                // In Report mode the edit row is still built but
                                                // nothing changes in the file, and totalCountEdit
                                                // stays 0.
                                                if (radioButtonEdit.Checked)
                                                {
                                                    AddEditLevel.EditLevel(xmlLevelDataConvert, xmlLevelDataConvert.plot);
                                                    totalCountEdit++;
                                                }
                                                data11.type = "Edit";
                                                if (xmlLevelDataConvert.levelName != exLevelConvert.levelName)
                                                {
                                                    // Example: XML "Curb" and file "Curb " give
                                                    // "Curb>>Replaces>>Curb " only if the file's name
                                                    // differs after the XML side was trimmed.
                                                    data11.levelName = xmlLevelDataConvert.levelName + ">>Replaces>>" + exLevelConvert.levelName;
                                                }
                                                else
                                                {
                                                    data11.levelName = xmlLevelDataConvert.levelName;
                                                }
                                                if (xmlLevelDataConvert.levelCode != exLevelConvert.levelCode)
                                                {
                                                    data11.levelCode = xmlLevelDataConvert.levelCode.ToString() + ">>Replaces>>" + exLevelConvert.levelCode.ToString();
                                                }
                                                else
                                                    data11.levelCode = xmlLevelDataConvert.levelCode.ToString();
                                                // Line style columns are filled only when they
                                                // differ; matching fields stay empty strings.
                                                if (xmlLevelDataConvert.lineStyleName != exLevelConvert.lineStyleName)
                                                {
                                                    data11.lineStyleName = xmlLevelDataConvert.lineStyleName + ">>Replaces>>" + exLevelConvert.lineStyleName;
                                                }
                                                if (xmlLevelDataConvert.lineStyleCode != exLevelConvert.lineStyleCode)
                                                {
                                                    data11.lineStyleCode = xmlLevelDataConvert.lineStyleCode.ToString() + ">>Replaces>>" + exLevelConvert.lineStyleCode.ToString();
                                                }
                                                if (xmlLevelDataConvert.color != exLevelConvert.color)
                                                {
                                                    data11.color = xmlLevelDataConvert.color.ToString() + ">>Replaces>>" + exLevelConvert.color.ToString();
                                                }
                                                if (xmlLevelDataConvert.lineWeight != exLevelConvert.lineWeight)
                                                {
                                                    data11.lineWeight = xmlLevelDataConvert.lineWeight.ToString() + ">>Replaces>>" + exLevelConvert.lineWeight.ToString();
                                                }
                                                if (xmlLevelDataConvert.description != exLevelConvert.description)
                                                {
                                                    data11.description = xmlLevelDataConvert.description + ">>Replaces>>" + exLevelConvert.description;
                                                }
                                                if (xmlLevelDataConvert.plot != exLevelConvert.plot)
                                                {
                                                    data11.plot = xmlLevelDataConvert.plot.ToString() + ">>Replaces>>" + exLevelConvert.plot.ToString();
                                                }
                                                if (xmlLevelDataConvert.materialName != exLevelConvert.materialName)
                                                {
                                                    data11.materialName = xmlLevelDataConvert.materialName + ">>Replaces>>" + exLevelConvert.materialName;
                                                }
                                                if (errorRunCount > 0)
                                                    updateReportList(fullReport, xmlLevelDataConvert);
                                                fullReport.Add(data11);
                                            }
                                        }
                                        else
                                        {
                                            // The level number is unchanged here, so no number
                                            // clash check is needed. Unlike the branch above, this
                                            // one writes no line style columns.
                                            data11.type = "Edit";
                                            if (xmlLevelDataConvert.levelName != exLevelConvert.levelName)
                                            {
                                                data11.levelName = xmlLevelDataConvert.levelName + ">>Replaces>>" + exLevelConvert.levelName;
                                            }
                                            else
                                            {
                                                data11.levelName = xmlLevelDataConvert.levelName;
                                            }
                                            if (xmlLevelDataConvert.levelCode != exLevelConvert.levelCode)
                                            {
                                                data11.levelCode = xmlLevelDataConvert.levelCode.ToString() + ">>Replaces>>" + exLevelConvert.levelCode.ToString();
                                            }
                                            else
                                                data11.levelCode = xmlLevelDataConvert.levelCode.ToString();
                                            if (xmlLevelDataConvert.color != exLevelConvert.color)
                                            {
                                                data11.color = xmlLevelDataConvert.color.ToString() + ">>Replaces>>" + exLevelConvert.color.ToString();
                                            }
                                            if (xmlLevelDataConvert.lineWeight != exLevelConvert.lineWeight)
                                            {
                                                data11.lineWeight = xmlLevelDataConvert.lineWeight.ToString() + ">>Replaces>>" + exLevelConvert.lineWeight.ToString();
                                            }
                                            if (xmlLevelDataConvert.description != exLevelConvert.description)
                                            {
                                                data11.description = xmlLevelDataConvert.description + ">>Replaces>>" + exLevelConvert.description;
                                            }
                                            if (xmlLevelDataConvert.plot != exLevelConvert.plot)
                                            {
                                                data11.plot = xmlLevelDataConvert.plot.ToString() + ">>Replaces>>" + exLevelConvert.plot.ToString();
                                            }
                                            if (xmlLevelDataConvert.materialName != exLevelConvert.materialName)
                                            {
                                                data11.materialName = xmlLevelDataConvert.materialName + ">>Replaces>>" + exLevelConvert.materialName;
                                            }
                                            // The edit is applied after the row is built, and only
                                            // in Update mode.
                                            if (radioButtonEdit.Checked)
                                            {
                                                AddEditLevel.EditLevel(xmlLevelDataConvert, xmlLevelDataConvert.plot);
                                                totalCountEdit++;
                                            }
                                            if (errorRunCount > 0)
                                                updateReportList(fullReport, xmlLevelDataConvert);
                                            fullReport.Add(data11);
                                        }
                                    }
                                }
                                else
                                {
                                    ReportData data2 = new ReportData();
                                    // No level has this name; the add can happen only if no level
                                    // already holds the XML level number.
                                    if (levels.GetLevelByCode((LevelCode)xmlLevelDataConvert.levelCode, true).IsValid == false)
                                    {
                                        data2.type = "Add";
                                        data2.levelName = xmlLevelDataConvert.levelName.ToString();
                                        data2.levelCode = xmlLevelDataConvert.levelCode.ToString();
                                        data2.lineStyleName = xmlLevelDataConvert.lineStyleName.ToString();
                                        data2.lineStyleCode = xmlLevelDataConvert.lineStyleCode.ToString();
                                        data2.color = xmlLevelDataConvert.color.ToString();
                                        data2.lineWeight = xmlLevelDataConvert.lineWeight.ToString();
                                        data2.description = xmlLevelDataConvert.description;
                                        data2.plot = xmlLevelDataConvert.plot.ToString();

                                        // totalCountAdd counts only real adds, so Report mode
                                        // never causes a second pass.
                                        if (radioButtonEdit.Checked)
                                        {
                                            AddEditLevel.AddNewLevel(xmlLevelDataConvert, xmlLevelDataConvert.plot);
                                            totalCountAdd++;
                                        }
                                        if (errorRunCount > 0)
                                            updateReportList(fullReport, xmlLevelDataConvert);
                                    }
                                    else
                                    {
                                        // The name is free but the number is taken, so the level
                                        // is reported and not added.
                                        data2.type = "Add: Number Already Used";
                                        data2.levelName = xmlLevelDataConvert.levelName.ToString();
                                        data2.levelCode = xmlLevelDataConvert.levelCode.ToString();
                                        if (errorRunCount > 0)
                                            updateReportList(fullReport, xmlLevelDataConvert);
                                    }
                                    fullReport.Add(data2);
                                }
                            }
                        }

                    }
                    // Counts finished passes: 1 after the first pass, 21 after the twenty-first.
                    errorRunCount++;
                    // Report mode always stops after one pass.
                    if (radioButtonReport.Checked == true)
                    {
                        break;
                    }
                    //Run 20 times to solve erros with levels added later in xml reference a level created earlier.  If not 'resolved', most cause it to stop adding all level together
                    if (errorRunCount > 20)
                    {
                        // Reached when a twenty-first pass has finished, so at most 21 passes run;
                        // the rows built so far are still shown.
                        MessageBox.Show("Final solution could not be resolved in single run of application " + "\r\n" + " Save current error list and re - run the application " + "\r\n" + " Some changes have been made to current file", "Important", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        break;
                    }
                    //if levels added or edited, run this application again
                } while (totalCountAdd > 0 || totalCountEdit > 0);

                // Save is enabled only when this part finished without an exception.
                this.buttonSave.Enabled = true;
                // ReportData does not override equality, so Distinct removes only repeated
                // references to the same object, not rows with equal text.
                List<ReportData> result = fullReport.Distinct().ToList();

                // Nine columns, in the same order as the data array below and the workbook columns
                // in buttonSave_Click; the material name is kept in ReportData but not shown.
                listView.Columns.Add("Type", 120);
                listView.Columns.Add("Level Name", 120);
                listView.Columns.Add("Level Number", 100);
                listView.Columns.Add("Line Style Name", 120);
                listView.Columns.Add("Line Style Code", 100);
                listView.Columns.Add("Color", 100);
                listView.Columns.Add("Line Weight", 100);
                listView.Columns.Add("Description", 120);
                listView.Columns.Add("Plot", 100);
                int i = 0;
                foreach (var output in result)
                {
                    string[] data = new string[9];
                    data[0] = output.type;
                    data[1] = output.levelName;
                    data[2] = output.levelCode;
                    data[3] = output.lineStyleName;
                    data[4] = output.lineStyleCode;
                    data[5] = output.color;
                    data[6] = output.lineWeight;
                    data[7] = output.description;
                    data[8] = output.plot;
                    var listItem = new ListViewItem(data);

                    // Rows whose type text is shorter than two characters are not added; every
                    // type set in this method is longer.
                    if (data[0].Length > 1)
                    {
                        listView.Items.Add(listItem);
                    }
                    i++;
                }
                // Sorting sorts by item text, which is the Type column, so rows are grouped by
                // type.
                listView.Sorting = SortOrder.Ascending;
            }
            catch (Exception ex)
            {
                // An exception ends the method with whatever rows had been collected not shown,
                // since the ListView is filled only after the loop.
                MessageBox.Show("Unable To Update Level!\n\nError: " + ex.Message, @"Standards Level Updater", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            finally
            {
                // Runs even after an error, so another file cannot be picked with the button once
                // Run has been pressed; the text box can still be edited.
                buttonFolder.Enabled = false;
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Writes the ListView rows, in their shown order, to a "Report" sheet of a new workbook
        /// and saves it to the chosen path.
        /// </summary>
        private void buttonSave_Click(object sender, EventArgs e)
        {
            var outputFileName = "";
            SaveFileDialog saveDialog = new SaveFileDialog();
            saveDialog.Title = "SaveFileDialog Export2File";
            saveDialog.Filter = "XLSX File (.xlsx) | *.xlsx";
            if (saveDialog.ShowDialog() == DialogResult.OK)
            {
                try
                {
                    outputFileName = saveDialog.FileName.ToString();
                    // Nothing is written if the dialog is cancelled; errors while building, saving
                    // or opening the file show one message box.
                    XLWorkbook logFile = new XLWorkbook();
                    logFile.AddWorksheet("Report");
                    IXLWorksheet worksheet = logFile.Worksheet("Report");
                    // Despite its name, lastCol holds the worksheet row number: row 1 is the
                    // header, data starts at row 2.
                    int lastCol = 1;
                    worksheet.Cell("A" + lastCol.ToString()).Value = "Type";
                    worksheet.Cell("B" + lastCol.ToString()).Value = "Level Name";
                    worksheet.Cell("C" + lastCol.ToString()).Value = "Level Number";
                    worksheet.Cell("D" + lastCol.ToString()).Value = "Line Style Name";
                    worksheet.Cell("E" + lastCol.ToString()).Value = "Line Style Code";
                    worksheet.Cell("F" + lastCol.ToString()).Value = "Color";
                    worksheet.Cell("G" + lastCol.ToString()).Value = "Line Weight";
                    worksheet.Cell("H" + lastCol.ToString()).Value = "Description";
                    worksheet.Cell("I" + lastCol.ToString()).Value = "Plot";
                    // Each ListView item is expected to have nine subitems, as built in
                    // buttonRun_Click.
                    lastCol = 2;
                    foreach (ListViewItem item in listView.Items)
                    {
                        var type = item.SubItems[0];
                        var levelName = item.SubItems[1];
                        var levelCode = item.SubItems[2];
                        var lineStyleName = item.SubItems[3];
                        var lineStyleCode = item.SubItems[4];
                        var colorValue = item.SubItems[5];
                        var lineWeight = item.SubItems[6];
                        var description = item.SubItems[7];
                        var plot = item.SubItems[8];
                        worksheet.Cell(lastCol, 1).Value = type.Text;
                        worksheet.Cell(lastCol, 2).Value = levelName.Text;
                        worksheet.Cell(lastCol, 3).Value = levelCode.Text;
                        worksheet.Cell(lastCol, 4).Value = lineStyleName.Text;
                        worksheet.Cell(lastCol, 5).Value = lineStyleCode.Text;
                        worksheet.Cell(lastCol, 6).Value = colorValue.Text;
                        worksheet.Cell(lastCol, 7).Value = lineWeight.Text;
                        worksheet.Cell(lastCol, 8).Value = description.Text;
                        worksheet.Cell(lastCol, 9).Value = plot.Text;
                        lastCol++;
                    }
                    // SaveAs writes the file to the path picked in the dialog.
                    logFile.SaveAs(outputFileName);
                    // Process.Start is passed the saved file's path; an exception it throws lands
                    // in the same message box, after the file is already saved.
                    Process.Start(outputFileName);
                }
                catch (Exception ex)
                {
                    MessageBox.Show("Unable To Save Level Log!\n\nError: " + ex.Message, @"Standards Level Updater Log", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }

        /// <summary>
        /// Unchecks Update when Report becomes checked, so at most one mode is on.
        /// </summary>
        private void radioButton1_CheckedChanged(object sender, EventArgs e)
        {
            if (this.radioButtonReport.Checked)
            {
                this.radioButtonEdit.Checked = false;
            }
        }
        /// <summary>
        /// Unchecks Report when Update becomes checked; the two handlers together keep the modes
        /// mutually exclusive.
        /// </summary>
        private void radioButtonEdit_CheckedChanged(object sender, EventArgs e)
        {
            if (this.radioButtonEdit.Checked)
            {
                this.radioButtonReport.Checked = false;
            }
        }
        /// <summary>
        /// Run is enabled only while the text names a file that exists; it fires on typing and when
        /// the file dialog sets the text.
        /// </summary>
        private void textBoxSelectedFolder_TextChanged(object sender, EventArgs e)
        {
            if (System.IO.File.Exists(this.textBoxSelectedFolder.Text))
            {
                this.buttonRun.Enabled = true;
            }
            else
            {
                this.buttonRun.Enabled = false;
            }
        }
    }
}
