/*
 * Turns a rebar spreadsheet chosen in a small MicroStation-hosted form into a drawn bar-list
 * table, spread over as many sheet models of the active design file as the rows need. The input
 * button's handler copies a seed sheet model, reads units, subunits and rows, and passes each to a
 * row routine that lays out fixed-width cells; the cell builders end in DrawLine and
 * PlaceTextElement. Elements always go to the active model, so each page break activates a fresh
 * copy first. All routines share one text style whose justification each sets before placing text,
 * and coordinates stay in master units until those two helpers scale them.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using Bentley.MstnPlatformNET.WinForms;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ModelReference = Bentley.Interop.MicroStationDGN.ModelReference;
using DesignFile = Bentley.Interop.MicroStationDGN.DesignFile;


namespace CONNECTRebar
{
    /// <summary>
    /// Derives from Adapter and uses its Form members (Text, Controls, Close, layout calls); the
    /// drawing routines are reached through the input button's click handler.
    /// </summary>
    public class SelectFileToConvertForm : Adapter
    {
        private Button btn_Browse;
        /// <summary>
        /// Holds the spreadsheet path; Browse fills it, but it can also be typed into, and the
        /// input handler only checks File.Exists on whatever text it holds.
        /// </summary>
        private TextBox txtbox_InputFile;
        private Button btn_Input;
        private Button btn_Cancel;
        private IContainer components = null;

        public SelectFileToConvertForm()
        {
            // InitializeComponent has to run first so the controls exist before anything else
            // touches the form; the title then appends the executing assembly's version number.
            InitializeComponent();
            Text = "Select Rebar Output File v" + Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }

        #region UI Events
        /// <summary>
        /// Creates the sheet model in the active design file using a model of the seed file as a seed
        /// </summary>
        private ModelReference
            CreateSheetModelInActiveDesignFile(string seedFilePath, string seedModelName, string newModelName,
                string sheetDescription)
        {
            // Reused as the return value: it first holds the matching model of the seed file, then
            // the copy made in the active file. It stays null when no seed model matches, and
            // callers must be ready for that.
            ModelReference seedModel = null;
            // The seed design file is opened through the COM application object; its models are
            // then searched by name.
            DesignFile dgnFile = Utilities.ComApp.OpenDesignFileForProgram(seedFilePath, true);
            foreach (ModelReference model in dgnFile.Models)
            {
                // Both names go through ToLower, so the match ignores case, and the first match
                // ends the search.
                if (model.Name.ToLower() == seedModelName.ToLower())
                {
                    seedModel = model;
                    break;
                }
            }

            if (seedModel != null)
            {
                bool wasFound = false;
                // Every model of the active file is scanned, without stopping at a hit, for a name
                // that clashes with the requested one regardless of case.
                foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
                {
                    if (model.Name.ToLower() == newModelName.ToLower())
                    {
                        wasFound = true;
                    }
                }

                // On a clash the current date-time text is appended straight onto the name with no
                // separator, so 'Rebar Sheet 4' becomes 'Rebar Sheet 4' followed directly by the
                // local date and time.
                if (wasFound)
                    newModelName += System.DateTime.Now.ToString();
                // Copies the seed model into the active design file under the new name and
                // description; the returned reference is the copy, not the seed.
                seedModel = Utilities.ComApp.ActiveDesignFile.Models.Copy(seedModel, newModelName, sheetDescription);
            }

            return seedModel;

        }
        /// <summary>
        /// Main run point for taking excel to DGN in the xls to dgn
        /// </summary>
        private void btn_Input_Click(object sender, EventArgs e)
        {
            // Stays empty unless MS_SEEDFILES is defined and names an existing directory; when
            // empty, the seed path below is relative to the current directory.
            string path = string.Empty;
            if (ConfigurationManager.IsVariableDefined("MS_SEEDFILES"))
            {
                var pathOut = ConfigurationManager.GetVariable("MS_SEEDFILES");
                if (Directory.Exists(pathOut))
                    path = pathOut;
            }

            // The join inserts no separator, so the configuration value needs a trailing one for
            // the path to reach its Sheets subfolder.
            var seedFilePath = path + "Sheets/PELTELIN Sheet Seed.dgn";
            var seedModelName = "ANSI B Cut - Bridge";
            int iteration = 0;
            string newModelName = "";
            // Numbers the next sheet from existing models: each name containing 'Rebar Sheet' is
            // split on spaces and its third word parsed, and the last such model visited sets
            // iteration. With 'Rebar Sheet 3' in the file, iteration becomes 3 and the first new
            // sheet is 'Rebar Sheet 4'; with none it is 'Rebar Sheet 1'.
            foreach (ModelReference model in Utilities.ComApp.ActiveDesignFile.Models)
            {
                if (model.Name.Contains("Rebar Sheet"))
                {
                    string[] splitter = model.Name.Split(' ');
                    // Throws when a matching name has fewer than three words or a non-numeric
                    // third word, such as 'Rebar Sheet Notes', and then nothing is drawn.
                    iteration = Convert.ToInt32(splitter[2]);
                }
            }

            // Incremented once here; every page break below increments it again, so sheet numbers
            // run on from the last existing one.
            iteration++;
            newModelName = "Rebar Sheet " + iteration;
            // The first sheet is created before the text style and the input file are checked, so
            // either failure below still leaves this new sheet model in the file.
            var newModel = CreateSheetModelInActiveDesignFile(seedFilePath, seedModelName, newModelName, "Rebar Sheet");
            if (newModel != null)
            {
                // Activation decides where drawing lands: DrawLine and PlaceTextElement add to the
                // session's active model, so everything until the next page break goes into this
                // sheet.
                newModel.Activate();
                // The style name comes from the settings and is matched ignoring case; a missing
                // style stops processing with a message.
                var textStyle = GetTextStyleByName(Properties.Settings.Default.TextStyleName);
                if (textStyle == null)
                {
                    MessageBox.Show(Properties.Settings.Default.TextStyleName + " not found.  Processing stopped.");
                    return;
                }
                // Justification 1 only stands until the first header cell, because every cell
                // builder overwrites it before placing text.
                textStyle.SetProperty(TextStyleProperty.Justification, 1u);
                // Each change to the shared style is followed by SaveModelSettings on the active
                // model, a pairing repeated throughout the drawing routines.
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                // Read only now, after the sheet exists; a missing file shows its message at the
                // end of this handler.
                var fileToGet = txtbox_InputFile.Text;
                if (File.Exists(fileToGet))
                {

                    double charHeight = 0.0063;
                    double charWidth = 0.0063;
                    // Sheet capacity in 0.0126-high slots: 63 slots span 0.7938, so a full sheet
                    // runs from the table top at 0.87028 down to 0.07648.
                    int maxRows = 63;
                    // Starts at 1 and becomes 2 once the two-slot header is drawn, so from then on
                    // it equals the number of slots used; page breaks reset it to 2 for the same
                    // reason.
                    int rowCount = 1;
                    textStyle.GetProperty(TextStyleProperty.Height, out charHeight);
                    textStyle.GetProperty(TextStyleProperty.Width, out charWidth);
                    string lineworkLevel = Properties.Settings.Default.LineworkLevel;
                    string textLevelName = Properties.Settings.Default.TextLevel;
                    // Top-left corner of the table in master units; every sheet restarts from this
                    // same point.
                    var loc = new DPoint3d(0.3437493125, 0.87028);
                    DrawTableHeader(loc, lineworkLevel, textStyle, textLevelName);
                    // Moves below the two header rows (2 × 0.0126).
                    loc.Y -= 0.0252;
                    rowCount++;
                    // Returns units, each holding subunits, each holding rows; the three nested
                    // loops below draw them in that order.
                    var rebarData = PELTELIN.CADD.RebarData.Rebars.GetRebarData(fileToGet);

                    foreach (var unitData in rebarData)
                    {
                        // A unit row breaks the page from rowCount 61 (maxRows - 2), a subunit row
                        // from 62 and a data row from 63, so a unit heading always leaves at least
                        // two free slots after it and a subunit heading at least one.
                        if (rowCount >= maxRows - 2)
                        {
                            // Page break: takes the next sheet number, copies and activates a
                            // fresh seed model so later elements go to it, redraws the header and
                            // resets rowCount. The same block repeats at each nesting level.
                            iteration++;
                            newModelName = "Rebar Sheet " + iteration;
                            newModel = CreateSheetModelInActiveDesignFile(seedFilePath, seedModelName, newModelName, "Rebar Sheet");
                            newModel.Activate();
                            loc = new DPoint3d(0.3437493125, 0.87028);
                            DrawTableHeader(loc, lineworkLevel, textStyle, textLevelName);
                            loc.Y -= 0.0252;
                            rowCount = 2;
                        }
                        // Unit names are centred across the full table width.
                        DrawUnitRow(loc, lineworkLevel, textStyle, textLevelName, unitData.UnitName);
                        // Unit and subunit bands each take one slot.
                        loc.Y -= 0.0126;
                        rowCount++;
                        foreach (var subunitData in unitData.subunitData)
                        {
                            if (rowCount >= maxRows - 1)
                            {
                                iteration++;
                                newModelName = "Rebar Sheet " + iteration;
                                newModel = CreateSheetModelInActiveDesignFile(seedFilePath, seedModelName, newModelName, "Rebar Sheet");
                                newModel.Activate();
                                loc = new DPoint3d(0.3437493125, 0.87028);
                                DrawTableHeader(loc, lineworkLevel, textStyle, textLevelName);
                                loc.Y -= 0.0252;
                                rowCount = 2;
                            }
                            // Subunit names go into the left-offset full-width band.
                            DrawSubUnitRow(loc, lineworkLevel, textStyle, textLevelName, subunitData.SubUnitName);
                            loc.Y -= 0.0126;
                            rowCount++;
                            foreach (var rowData in subunitData.rowData)
                            {
                                if (rowCount >= maxRows)
                                {
                                    iteration++;
                                    newModelName = "Rebar Sheet " + iteration;
                                    newModel = CreateSheetModelInActiveDesignFile(seedFilePath, seedModelName, newModelName, "Rebar Sheet");
                                    newModel.Activate();
                                    loc = new DPoint3d(0.3437493125, 0.87028);
                                    DrawTableHeader(loc, lineworkLevel, textStyle, textLevelName);
                                    loc.Y -= 0.0252;
                                    rowCount = 2;
                                }
                                // A non-empty BThirtyfive marks a two-slot vary row. The test
                                // above only breaks at 63, so a vary row started at rowCount 62 is
                                // still drawn and leaves rowCount at 64.
                                if (rowData.VaryrowData.BThirtyfive != "")
                                {
                                    DrawVaryRow(loc, lineworkLevel, textStyle, textLevelName, rowData);
                                    loc.Y -= 0.0252;
                                    rowCount += 2;
                                }
                                else
                                {
                                    // A row carrying a comment is drawn as a full-width
                                    // left-offset band, like a subunit heading, with the comment
                                    // as its text; otherwise the normal cell row is drawn.
                                    if (rowData.Comment != string.Empty)
                                    {
                                        DrawSubUnitRow(loc, lineworkLevel, textStyle, textLevelName, rowData.Comment);

                                    }
                                    else
                                    {
                                        DrawRow(loc, lineworkLevel, textStyle, textLevelName, rowData);
                                    }

                                    // Both single-slot cases step down one slot.
                                    loc.Y -= 0.0126;
                                    rowCount++;
                                }
                            }
                        }
                    }
                }
                else
                { MessageBox.Show("That file doesn't exist."); }
            }
        }
        #endregion
        #region drawing subroutines
        /// <summary>
        /// Draws the Vary Row
        /// </summary>
        private void DrawVaryRow(DPoint3d origin, string levelName, DgnTextStyle textStyle, string textLevelName,
        PELTELIN.CADD.RebarData.RowData incomingFromJugs)
        {
            // Draws one two-slot data row (0.0252 high) whose columns line up with the header.
            // Single cells span both slots, while the eight dimension columns and the last two are
            // split: a top cell from the row's own fields and a bottom cell from its VaryrowData
            // fields. Widths run 0.0299, 0.028, 0.0532, 0.0532, 0.0257, 0.012, 0.012, eight of
            // 0.0577, then 0.0209 and 0.0284, totalling 0.7249.
            double xPointToStart = origin.X;
            double yPointToStart = origin.Y;
            // Cell Region 1
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            BuildBox(xPointToStart, yPointToStart, 0.0299, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.One);
            // x advances by each cell's width, so the next cell starts at the previous one's right
            // edge.
            xPointToStart += 0.0299;
            BuildBox(xPointToStart, yPointToStart, 0.028, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.Two);
            xPointToStart += 0.028;
            // Length column: 'VARY' in the upper slot, feet and inches from BThree and BFour in
            // the lower.
            BuildVaryBox(xPointToStart, yPointToStart, 0.0532, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BThree, incomingFromJugs.VaryrowData.BFour);
            xPointToStart += 0.0532;
            // BuildSetsBox takes the bar count first and the sets count second, so Five goes to
            // noBars and BThirtyfive to noSets.
            BuildSetsBox(xPointToStart, yPointToStart, 0.0532, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.Five, incomingFromJugs.VaryrowData.BThirtyfive);
            xPointToStart += 0.0532;
            BuildBox(xPointToStart, yPointToStart, 0.0257, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.Six);
            xPointToStart += 0.0257;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.Seven);
            xPointToStart += 0.012;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0252, levelName, textStyle, textLevelName, incomingFromJugs.Eight);
            xPointToStart += 0.012;
            // Each dimension column is drawn twice at the same x: the upper half-height cell here,
            // the lower one 0.0126 further down on the next line.
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Nine, incomingFromJugs.Ten, incomingFromJugs.Eleven);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BNine, incomingFromJugs.VaryrowData.BTen, incomingFromJugs.VaryrowData.BEleven);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twelve, incomingFromJugs.Thirteen, incomingFromJugs.Fourteen);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BTwelve, incomingFromJugs.VaryrowData.BThirteen, incomingFromJugs.VaryrowData.BFourteen);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Fifteen, incomingFromJugs.Sixteen, incomingFromJugs.Seventeen);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BFifteen, incomingFromJugs.VaryrowData.BSixteen, incomingFromJugs.VaryrowData.BSeventeen);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Eighteen, incomingFromJugs.Nineteen, incomingFromJugs.Twenty);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BEighteen, incomingFromJugs.VaryrowData.BNineteen, incomingFromJugs.VaryrowData.BTwenty);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyone, incomingFromJugs.Twentytwo, incomingFromJugs.Twentythree);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BTwentyone, incomingFromJugs.VaryrowData.BTwentytwo, incomingFromJugs.VaryrowData.BTwentythree);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyfour, incomingFromJugs.Twentyfive, incomingFromJugs.Twentysix);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BTwentyfour, incomingFromJugs.VaryrowData.BTwentyfive, incomingFromJugs.VaryrowData.BTwentysix);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyseven, incomingFromJugs.Twentyeight, incomingFromJugs.Twentynine);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BTwentyseven, incomingFromJugs.VaryrowData.BTwentyeight, incomingFromJugs.VaryrowData.BTwentynine);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirty, incomingFromJugs.Thirtyone, incomingFromJugs.Thirtytwo);
            BuildThreePartBox(xPointToStart, yPointToStart - 0.0126, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BThirty, incomingFromJugs.VaryrowData.BThirtyone, incomingFromJugs.VaryrowData.BThirtytwo);
            xPointToStart += 0.0577;
            // The last two columns follow the same upper/lower split with plain boxes.
            BuildBox(xPointToStart, yPointToStart, 0.0209, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirtythree);
            BuildBox(xPointToStart, yPointToStart - 0.0126, 0.0209, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BThirtythree);
            xPointToStart += 0.0209;
            BuildBox(xPointToStart, yPointToStart, 0.0284, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirtyfour);
            BuildBox(xPointToStart, yPointToStart - 0.0126, 0.0284, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.VaryrowData.BThirtyfour);
        }
        /// <summary>
        /// Sends two key-ins through the COM input queue: one creating a sheet model with the given
        /// name, then one activating it, with the name in double quotes in the second.
        /// </summary>
        private void SetActiveModel(string newModelName)
        {
            var app = Utilities.ComApp;
            var commandToSend = " model create sheet " + newModelName;
            app.CadInputQueue.SendCommand(commandToSend, true);
            commandToSend = " model active \"" + newModelName + "\"";
            app.CadInputQueue.SendCommand(commandToSend, true);
        }
        /// <summary>
        /// Reaches the same kind of result as CreateSheetModelInActiveDesignFile through
        /// DgnPlatformNET objects instead of COM; the caller picks the model type and gets back the
        /// new DgnModel.
        /// </summary>
        private DgnModel CopyModelFromExternalFile(string sourceDgnFilename, string sourceModelName, string newModelName,
            DgnModelType dgnModelType)
        {
            //Creates a new model in the active DGN file using a model of a DGN file on disk as its seed

            //verify source DGN File exists
            if (File.Exists(sourceDgnFilename))
            {
                StatusInt loadDgnFileStatus;

                //create a DGN document for the source DGN file
                var DgnFileDoc = DgnDocument.CreateForLocalFile(sourceDgnFilename);

                //create a file owner object and use it to load the source DGN file
                var SourceDgnFileOwner = DgnFile.Create(DgnFileDoc, DgnFileOpenMode.ReadOnly);
                // The file is loaded before its models are looked up, since FindModelIdByName and
                // LoadRootModelById work on the loaded file.
                SourceDgnFileOwner.DgnFile.LoadDgnFile(out loadDgnFileStatus);

                var SourceDgnFile = SourceDgnFileOwner.DgnFile;

                StatusInt loadModelStatus;

                //find the specified model in the source DGN file
                var sourceModel = SourceDgnFile.LoadRootModelById(out loadModelStatus,
                    SourceDgnFile.FindModelIdByName(sourceModelName), true, true, false);

                //create a new model in the active DGN file with the copied model's symbology
                DgnModelStatus newModelCopyStatus;
                return Session.Instance.GetActiveDgnFile().CreateNewModel(out newModelCopyStatus, newModelName,
                    dgnModelType, false, sourceModel);
            }
            else
            {
                //if the source file does not exist return nothing
                return null; //return nothing
            }
        }

        /// <summary>
        /// Draws one full-width band (0.7249 × 0.0126) with text near its left edge. Justification
        /// 1 is set here because BuildSubUnitBox sets none and uses whatever the shared style
        /// carries, so this call has to come first.
        /// </summary>
        private static void DrawSubUnitRow(DPoint3d origin, string levelName, DgnTextStyle textStyle,
            string textLevelName, string unitName)
        {
            double xPointToStart = origin.X;
            double yPointToStart = origin.Y;
            textStyle.SetProperty(TextStyleProperty.Justification, 1u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            BuildSubUnitBox(xPointToStart, yPointToStart, 0.7249, 0.0126, levelName, textStyle, textLevelName,
                unitName);
        }
        /// <summary>
        /// Draws the four edges from the top-left corner clockwise (top, right side, bottom, left
        /// side) and places text 0.05 in from the left edge at mid-height; empty text draws only
        /// the frame.
        /// </summary>
        private static void BuildSubUnitBox(double startingPointX, double startingPointY, double endingPointChangeX,
            double endingPointChangeY, string levelName, DgnTextStyle textStyle, string textLevelName, string text)
        {
            DrawLine(startingPointX, startingPointY, startingPointX + endingPointChangeX, startingPointY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY, startingPointX + endingPointChangeX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY - endingPointChangeY, startingPointX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX, startingPointY - endingPointChangeY, startingPointX, startingPointY, levelName);
            // For a row top at y = 0.82 the text origin sits at y = 0.8137, half a slot (0.0063)
            // lower.
            var loc = new DPoint3d((startingPointX) + 0.05, startingPointY - (endingPointChangeY / 2));
            if (text != "")
            {
                PlaceTextElement(text, 5, loc, textStyle, textLevelName);
            }
        }

        /// <summary>
        /// Goes through BuildBox, so the unit name is centred across the full 0.7249 width instead
        /// of offset from the left as in a subunit band.
        /// </summary>
        private static void DrawUnitRow(DPoint3d origin, string levelName, DgnTextStyle textStyle,
            string textLevelName, string unitName)
        {
            double xPointToStart = origin.X;
            double yPointToStart = origin.Y;
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            BuildBox(xPointToStart, yPointToStart, 0.7249, 0.0126, levelName, textStyle, textLevelName, unitName);
        }

        /// <summary>
        /// Draws one single-slot data row left to right, advancing x by each cell's width so the
        /// cells fall under the header columns: 0.0299 + 0.028 under MARK's 0.0579, 0.012 + 0.012
        /// under STY's 0.024, and 0.0577 under each letter column.
        /// </summary>
        private static void DrawRow(DPoint3d origin, string levelName, DgnTextStyle textStyle, string textLevelName, PELTELIN.CADD.RebarData.RowData incomingFromJugs)
        {
            double xPointToStart = origin.X;
            double yPointToStart = origin.Y;
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            BuildBox(xPointToStart, yPointToStart, 0.0299, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.One);
            xPointToStart += 0.0299;
            BuildBox(xPointToStart, yPointToStart, 0.028, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Two);
            xPointToStart += 0.028;
            // The length column carries feet and inches only; the empty third part skips the
            // fraction text.
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0532, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Three, incomingFromJugs.Four, "");
            xPointToStart += 0.0532;
            BuildBox(xPointToStart, yPointToStart, 0.0532, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Five);
            xPointToStart += 0.0532;
            BuildBox(xPointToStart, yPointToStart, 0.0257, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Six);
            xPointToStart += 0.0257;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Seven);
            xPointToStart += 0.012;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Eight);
            xPointToStart += 0.012;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Nine, incomingFromJugs.Ten, incomingFromJugs.Eleven);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twelve, incomingFromJugs.Thirteen, incomingFromJugs.Fourteen);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Fifteen, incomingFromJugs.Sixteen, incomingFromJugs.Seventeen);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Eighteen, incomingFromJugs.Nineteen, incomingFromJugs.Twenty);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyone, incomingFromJugs.Twentytwo, incomingFromJugs.Twentythree);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyfour, incomingFromJugs.Twentyfive, incomingFromJugs.Twentysix);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Twentyseven, incomingFromJugs.Twentyeight, incomingFromJugs.Twentynine);
            xPointToStart += 0.0577;
            BuildThreePartBox(xPointToStart, yPointToStart, 0.0577, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirty, incomingFromJugs.Thirtyone, incomingFromJugs.Thirtytwo);
            xPointToStart += 0.0577;
            BuildBox(xPointToStart, yPointToStart, 0.0209, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirtythree);
            xPointToStart += 0.0209;
            BuildBox(xPointToStart, yPointToStart, 0.0284, 0.0126, levelName, textStyle, textLevelName, incomingFromJugs.Thirtyfour);
        }

        /// <summary>
        /// Draws a rectangle and places up to three values at fixed tenths of its width: feet left
        /// of a dash at 4 tenths, inches around 5.5 to 6 tenths, the fraction at 8 tenths. For a
        /// 0.0577 column one tenth is 0.00577, so the dash sits 0.02308 in from the left edge.
        /// </summary>
        private static void BuildThreePartBox(double startingPointX, double startingPointY,
            double endingPointChangeX, double endingPointChangeY, string levelName, DgnTextStyle textStyle, string textLevelName, string textFeet, string textInches, string textFractions)
        {
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            DrawLine(startingPointX, startingPointY, startingPointX + endingPointChangeX, startingPointY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY, startingPointX + endingPointChangeX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY - endingPointChangeY, startingPointX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX, startingPointY - endingPointChangeY, startingPointX, startingPointY, levelName);
            var dashPiece = (endingPointChangeX) / 10;

            // The dash is drawn when feet or inches are present, except when feet is 'Vary', which
            // is centred on its own.
            if (textFeet != "" || textInches != "")
            {
                if (textFeet != "Vary")
                {
                    var loc2 = new DPoint3d((startingPointX) + (dashPiece * 4), startingPointY - (endingPointChangeY / 2));
                    PlaceTextElement("-", 5, loc2, textStyle, textLevelName);
                }
            }
            if (textFeet != "")
            {
                DPoint3d loc;
                // Default kept when no length branch matches, such as a four-character feet value,
                // which then lands at the model origin (0,0).
                loc = new DPoint3d();
                if (textFeet != "Vary")
                {
                    // Position follows the character count: 1 char at 3 tenths, 2 at 2.5 tenths, 3
                    // at 2 tenths. In a 0.0577 column, '12' lands 0.014425 from the left edge.
                    if (textFeet.Count() == 1)
                    {
                        loc = new DPoint3d((startingPointX) + (dashPiece * 3.00), startingPointY - ((endingPointChangeY) / 2));
                    }
                    if (textFeet.Count() == 2)
                    {
                        var tempOne = (startingPointX) + (dashPiece * 2.0);
                        var tempTwo = (startingPointX) + (dashPiece * 3.00);
                        loc = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                    }
                    if (textFeet.Count() == 3)
                    {
                        var tempOne = (startingPointX) + (dashPiece * 1.0);
                        var tempTwo = (startingPointX) + (dashPiece * 3.00);
                        loc = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                    }
                }
                else
                {
                    // 'Vary' is centred in the whole cell, as BuildBox text is.
                    loc = new DPoint3d((startingPointX) + (endingPointChangeX / 2), startingPointY - ((endingPointChangeY) / 2));
                }
                PlaceTextElement(textFeet, 5, loc, textStyle, textLevelName);
            }
            if (textInches != "")
            {
                DPoint3d loc3;
                // Inches longer than two characters keep this (0,0) default.
                loc3 = new DPoint3d();
                // 1 char at 6 tenths, 2 chars at 5.5 tenths; in a 0.0577 column, '10' lands
                // 0.031735 from the left edge.
                if (textInches.Count() == 1)
                {
                    loc3 = new DPoint3d((startingPointX) + (dashPiece * 6), startingPointY - ((endingPointChangeY) / 2));
                }
                if (textInches.Count() == 2)
                {
                    var tempOne = (startingPointX) + (dashPiece * 5);
                    var tempTwo = (startingPointX) + (dashPiece * 6);
                    loc3 = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                }
                PlaceTextElement(textInches, 5, loc3, textStyle, textLevelName);
            }
            if (textFractions != "")
            {
                // The fraction sits at 8 tenths whatever its length.
                var loc4 = new DPoint3d((startingPointX) + (dashPiece * 8), startingPointY - ((endingPointChangeY) / 2));
                PlaceTextElement(textFractions, 5, loc4, textStyle, textLevelName);
            }
        }
        /// <summary>
        /// Draws one tall cell using the full height passed in and writes two lines inside it: the
        /// sets count with 'Sets', or 'Set' for exactly '1', in the upper slot, and 'of' with the
        /// bar count in the lower slot.
        /// </summary>
        private void BuildSetsBox(double startingPointX, double startingPointY,
            double endingPointChangeX, double endingPointChangeY, string levelName, DgnTextStyle textStyle, string textLevelName, string noBars, string noSets)
        {
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            DrawLine(startingPointX, startingPointY, startingPointX + endingPointChangeX, startingPointY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY, startingPointX + endingPointChangeX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY - endingPointChangeY, startingPointX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX, startingPointY - endingPointChangeY, startingPointX, startingPointY, levelName);
            var dashPiece = (endingPointChangeX) / 10;
            DPoint3d loc;
            loc = new DPoint3d();
            // Overwrites the height with one slot so text centres on the upper slot: for a box top
            // at y, the first line sits at y - 0.0063.
            endingPointChangeY = 0.0126;
            // A sets count of 1 char goes at 3 tenths and 2 or 3 chars at 2 tenths; any other
            // length keeps the (0,0) default.
            switch (noSets.Length)
            {
                case 1:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 3.00), startingPointY - ((endingPointChangeY) / 2));
                    break;
                case 2:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 2.0), startingPointY - ((endingPointChangeY) / 2));
                    break;
                case 3:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 2.0), startingPointY - ((endingPointChangeY) / 2));
                    break;

            }
            PlaceTextElement(noSets, 5, loc, textStyle, textLevelName);
            var setsWord = "Sets";
            // Only the exact string '1' gives the singular, so '01' still reads 'Sets'.
            if (noSets == "1")
            {
                setsWord = "Set";
            }

            loc = new DPoint3d((startingPointX) + (dashPiece * 7), startingPointY - ((endingPointChangeY) / 2));
            PlaceTextElement(setsWord, 5, loc, textStyle, textLevelName);
            // Moves down to the lower slot for the 'of' line.
            startingPointY -= 0.0126;
            endingPointChangeY = 0.0126;
            string of = "of";
            // 'of' at 3 tenths, left of the bar count.
            loc = new DPoint3d((startingPointX) + (dashPiece * 3.0), startingPointY - ((endingPointChangeY) / 2));
            PlaceTextElement(of, 5, loc, textStyle, textLevelName);

            // A bar count of 1, 2 or 3 chars goes at 8, 7 or 6 tenths; with width 0.0532 a tenth
            // is 0.00532, so '12' sits 0.03724 in. Any other length reuses the point where 'of'
            // was placed.
            switch (noBars.Length)
            {
                case 1:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 8), startingPointY - ((endingPointChangeY) / 2));
                    break;
                case 2:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 7), startingPointY - ((endingPointChangeY) / 2));
                    break;
                case 3:
                    loc = new DPoint3d((startingPointX) + (dashPiece * 6), startingPointY - ((endingPointChangeY) / 2));
                    break;
            }
            PlaceTextElement(noBars, 5, loc, textStyle, textLevelName);
        }
        /// <summary>
        /// Draws one two-slot cell with 'VARY' centred in the upper slot and a feet-dash-inches
        /// value in the lower slot, using the same tenth positions as BuildThreePartBox but with no
        /// fraction and no 'Vary' case.
        /// </summary>
        private void BuildVaryBox(double startingPointX, double startingPointY,
            double endingPointChangeX, double endingPointChangeY, string levelName, DgnTextStyle textStyle, string textLevelName, string incomingFeet, string incomingInches)
        {
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            DrawLine(startingPointX, startingPointY, startingPointX + endingPointChangeX, startingPointY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY, startingPointX + endingPointChangeX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY - endingPointChangeY, startingPointX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX, startingPointY - endingPointChangeY, startingPointX, startingPointY, levelName);
            var dashPiece = (endingPointChangeX) / 10;
            // Y is offset by half of (height - 0.0126); with the 0.0252 height passed in that
            // gives 0.0063, the middle of the upper slot.
            var loc = new DPoint3d((startingPointX) + (endingPointChangeX / 2), startingPointY - ((endingPointChangeY - 0.0126) / 2));
            PlaceTextElement("VARY", 5, loc, textStyle, textLevelName);
            // Shifts to the lower slot and fixes the slot height, so the positions below match a
            // single-slot three-part box.
            startingPointY -= 0.0126;
            endingPointChangeY = 0.0126;
            if (incomingFeet != "" || incomingInches != "")
            {
                // Unlike BuildThreePartBox, the dash here depends only on feet or inches being
                // non-empty.
                var loc2 = new DPoint3d((startingPointX) + (dashPiece * 4), startingPointY - (endingPointChangeY / 2));
                PlaceTextElement("-", 5, loc2, textStyle, textLevelName);
            }
            if (incomingFeet != "")
            {
                DPoint3d loc3;
                // Feet of four or more characters keep this (0,0) default.
                loc3 = new DPoint3d();
                if (incomingFeet.Count() == 1)
                {
                    loc3 = new DPoint3d((startingPointX) + (dashPiece * 3.00), startingPointY - ((endingPointChangeY) / 2));
                }
                if (incomingFeet.Count() == 2)
                {
                    var tempOne = (startingPointX) + (dashPiece * 2.0);
                    var tempTwo = (startingPointX) + (dashPiece * 3.00);
                    loc3 = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                }
                if (incomingFeet.Count() == 3)
                {
                    var tempOne = (startingPointX) + (dashPiece * 1.0);
                    var tempTwo = (startingPointX) + (dashPiece * 3.00);
                    loc3 = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                }
                PlaceTextElement(incomingFeet, 5, loc3, textStyle, textLevelName);
            }
            if (incomingInches != "")
            {
                DPoint3d loc4;
                // Inches of three or more characters keep this (0,0) default.
                loc4 = new DPoint3d();
                if (incomingInches.Count() == 1)
                {
                    loc4 = new DPoint3d((startingPointX) + (dashPiece * 6), startingPointY - ((endingPointChangeY) / 2));
                }
                if (incomingInches.Count() == 2)
                {
                    var tempOne = (startingPointX) + (dashPiece * 5);
                    var tempTwo = (startingPointX) + (dashPiece * 6);
                    loc4 = new DPoint3d(((tempOne + tempTwo) / 2), startingPointY - ((endingPointChangeY) / 2));
                }
                PlaceTextElement(incomingInches, 5, loc4, textStyle, textLevelName);
            }

        }

        /// <summary>
        /// Draws two header rows from the given top-left corner. The upper row has 15 labelled
        /// columns whose widths add to 0.7249 (0.0579 + 0.0532 + 0.0532 + 0.0257 + 0.024 + 8 ×
        /// 0.0577 + 0.0209 + 0.0284), the width the unit and subunit bands use. The lower row
        /// splits them into 34 sub-cells whose widths sum to the cell above, e.g. 0.0241 + 0.0169 +
        /// 0.0167 = 0.0577 under each letter.
        /// </summary>
        private static void DrawTableHeader(DPoint3d sheetOrigin, string levelName, DgnTextStyle textStyle, string textLevelName)
        {
            double xPointToStart = sheetOrigin.X;
            double yPointToStart = sheetOrigin.Y;

            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            var columnWidth1 = 0.0579;
            var columnWidth2 = .0532;
            var columnWidth3 = .0532;
            var columnWidth4 = .0257;
            var columnWidth5 = .024;
            var columnWidth6 = .0577;
            var columnWidth7 = .0577;
            var columnWidth8 = .0577;
            var columnWidth9 = .0577;
            var columnWidth10 = .0577;
            var columnWidth11 = .0577;
            var columnWidth12 = .0577;
            var columnWidth13 = .0577;
            var columnWidth14 = .0209;
            var columnWidth15 = .0284;
            var rowHeight = 0.0126;

            BuildBox(xPointToStart, yPointToStart,columnWidth1, rowHeight , levelName, textStyle, textLevelName, "MARK");
            xPointToStart += columnWidth1;
            BuildBox(xPointToStart, yPointToStart, columnWidth2, rowHeight, levelName, textStyle, textLevelName, "LENGTH");
            xPointToStart += columnWidth2;
            BuildBox(xPointToStart, yPointToStart, columnWidth3, rowHeight, levelName, textStyle, textLevelName, "NO");
            xPointToStart += columnWidth3;
            BuildBox(xPointToStart, yPointToStart, columnWidth4, rowHeight, levelName, textStyle, textLevelName, "TYP");
            xPointToStart += columnWidth4;
            BuildBox(xPointToStart, yPointToStart, columnWidth5, rowHeight, levelName, textStyle, textLevelName, "STY");
            xPointToStart += columnWidth5;
            BuildBox(xPointToStart, yPointToStart, columnWidth6, rowHeight, levelName, textStyle, textLevelName, "B");
            xPointToStart += columnWidth6;
            BuildBox(xPointToStart, yPointToStart, columnWidth7, rowHeight, levelName, textStyle, textLevelName, "C");
            xPointToStart += columnWidth7;
            BuildBox(xPointToStart, yPointToStart, columnWidth8, rowHeight, levelName, textStyle, textLevelName, "D");
            xPointToStart += columnWidth8;
            BuildBox(xPointToStart, yPointToStart, columnWidth9, rowHeight, levelName, textStyle, textLevelName, "E");
            xPointToStart += columnWidth9;
            BuildBox(xPointToStart, yPointToStart, columnWidth10, rowHeight, levelName, textStyle, textLevelName, "F");
            xPointToStart += columnWidth10;
            BuildBox(xPointToStart, yPointToStart, columnWidth11, rowHeight, levelName, textStyle, textLevelName, "H");
            xPointToStart += columnWidth11;
            BuildBox(xPointToStart, yPointToStart, columnWidth12, rowHeight, levelName, textStyle, textLevelName, "J");
            xPointToStart += columnWidth12;
            BuildBox(xPointToStart, yPointToStart, columnWidth13, rowHeight, levelName, textStyle, textLevelName, "K");
            xPointToStart += columnWidth13;
            BuildBox(xPointToStart, yPointToStart, columnWidth14, rowHeight, levelName, textStyle, textLevelName, "N");
            xPointToStart += columnWidth14;
            // Last upper cell; its right edge lands at the start x + 0.7249.
            BuildBox(xPointToStart, yPointToStart, columnWidth15, rowHeight, levelName, textStyle, textLevelName, "ϕ");

            xPointToStart = sheetOrigin.X;
            // The second row starts back at the left edge, one slot lower.
            yPointToStart = sheetOrigin.Y - 0.0126;
            BuildBox(xPointToStart, yPointToStart, 0.0299, 0.0126, levelName, textStyle, textLevelName, "SIZE");
            xPointToStart += 0.0299;
            BuildBox(xPointToStart, yPointToStart, 0.028, 0.0126, levelName, textStyle, textLevelName, "DES");
            xPointToStart += 0.028;
            // FT and IN here (0.0269 + 0.0263) together match the 0.0532 length cell that data
            // rows draw as one three-part box.
            BuildBox(xPointToStart, yPointToStart, 0.0269, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0269;
            BuildBox(xPointToStart, yPointToStart, 0.0263, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0263;
            BuildBox(xPointToStart, yPointToStart, 0.0532, .0126, levelName, textStyle, textLevelName, "BARS");
            xPointToStart += 0.0532;
            BuildBox(xPointToStart, yPointToStart, 0.0257, 0.0126, levelName, textStyle, textLevelName, "BAR");
            xPointToStart += 0.0257;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0126, levelName, textStyle, textLevelName, "A");
            xPointToStart += 0.012;
            BuildBox(xPointToStart, yPointToStart, 0.012, 0.0126, levelName, textStyle, textLevelName, "G");
            xPointToStart += 0.012;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0241, 0.0126, levelName, textStyle, textLevelName, "FT");
            xPointToStart += 0.0241;
            BuildBox(xPointToStart, yPointToStart, 0.0169, 0.0126, levelName, textStyle, textLevelName, "IN");
            xPointToStart += 0.0169;
            BuildBox(xPointToStart, yPointToStart, 0.0167, 0.0126, levelName, textStyle, textLevelName, "FR");
            xPointToStart += 0.0167;
            BuildBox(xPointToStart, yPointToStart, 0.0209, 0.0126, levelName, textStyle, textLevelName, "NO");
            xPointToStart += 0.0209;
            BuildBox(xPointToStart, yPointToStart, 0.0284, 0.0126, levelName, textStyle, textLevelName, "ANG");
        }
        /// <summary>
        /// Draws a rectangle whose top-left corner is the start point, extending right by the width
        /// and down by the height, and centres any non-empty text on its midpoint. It resets the
        /// shared style to justification 7 first, overriding any caller's value. Start
        /// (0.3437493125, 0.87028) with 0.0579 × 0.0126 puts the text at (0.3726993125, 0.86398).
        /// </summary>
        private static void BuildBox(double startingPointX, double startingPointY,
            double endingPointChangeX, double endingPointChangeY, string levelName, DgnTextStyle textStyle, string textLevelName, string text)
        {
            textStyle.SetProperty(TextStyleProperty.Justification, 7u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            DrawLine(startingPointX, startingPointY, startingPointX + endingPointChangeX, startingPointY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY, startingPointX + endingPointChangeX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX + endingPointChangeX, startingPointY - endingPointChangeY, startingPointX,
                startingPointY - endingPointChangeY, levelName);
            DrawLine(startingPointX, startingPointY - endingPointChangeY, startingPointX, startingPointY, levelName);
            var loc = new DPoint3d((startingPointX) + (endingPointChangeX / 2), startingPointY - ((endingPointChangeY) / 2));
            if (text != "")
            {
                PlaceTextElement(text, 5, loc, textStyle, textLevelName);
            }
        }
        private static void DrawLine(double startingPointX, double startingPointY,
            double endingPointX, double endingPointY, string levelName)
        {
            // Coordinates arrive in master units and are scaled by the active model's
            // UorPerMaster, with z = 0; at 1000 UORs per master unit, a 0.0126 slot becomes 12.6
            // UORs.
            double UOR = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            DgnModel dgnModel3D1 = Session.Instance.GetActiveDgnModel();
            var lineSegment = new DSegment3d(new DPoint3d(startingPointX * UOR, startingPointY * UOR, 0), new DPoint3d(endingPointX * UOR, endingPointY * UOR, 0));
            // Built against the active model, so the last Activate decides which sheet receives
            // the line.
            var line3D = new LineElement(dgnModel3D1, null, lineSegment);

            var setter = new ElementPropertiesSetter();
            // Let's set the level to something unique to this Print
            var lev = GetLevelIdByLevelName(levelName);
            setter.SetLevel(lev);
            setter.SetColor(SymbologyValue.ColorByLevel);
            setter.SetWeight(SymbologyValue.WeightByLevel);
            // Properties are applied before AddToModel so the element is written with them.
            setter.Apply(line3D);

            line3D.AddToModel();
        }
        private static void PlaceTextElement(string inputString, int numberCharacters, DPoint3d origin, DgnTextStyle textStyle, string levelName)
        {
            double UOR = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            DgnModel dgnModel3D1 = Session.Instance.GetActiveDgnModel();
            // The text block takes the shared style as it stands now, so the justification last
            // set by the calling builder governs this text.
            var textBlock = new TextBlock(textStyle, dgnModel3D1);
            // Scaled to UORs like DrawLine; the two-argument constructor leaves z at 0.
            DPoint3d locationDPoint = new DPoint3d(origin.X * UOR, origin.Y * UOR);
            textBlock.SetUserOrigin(locationDPoint);
            textBlock.AppendText(inputString);
            // No template element is passed, so the text block and the setter below supply the
            // element's properties.
            var text = (TextElement)TextHandlerBase.CreateElement(null, textBlock);

            var setter = new ElementPropertiesSetter();
            // Let's set the level to something unique to this Print
            var lev = GetLevelIdByLevelName(levelName);
            setter.SetLevel(lev);
            setter.SetColor(SymbologyValue.ColorByLevel);
            setter.SetWeight(SymbologyValue.WeightByLevel);
            setter.Apply(text);

            text.AddToModel();
        }
        /// <summary>
        /// Looks the name up in the active file's level cache and returns its id when valid;
        /// otherwise it returns the level named 'Default', so a misspelt level in the settings
        /// draws on that level instead of stopping.
        /// </summary>
        private static LevelId GetLevelIdByLevelName(string levelName)
        {
            var fileLevelCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            var handle = fileLevelCache.GetLevelByName(levelName, true);
            if (handle.IsValid)
            {
                return handle.LevelId;
            }

            handle = fileLevelCache.GetLevelByName("Default", true);
            return handle.LevelId;
        }
        /// <summary>
        /// Walks the active file's text styles and returns the first whose name matches after
        /// ToLower on both sides; returns null when none matches, which the input handler turns
        /// into a stop message.
        /// </summary>
        private static DgnTextStyle GetTextStyleByName(string TextStyleName)
        {
            
            var tx_styles = Session.Instance.GetActiveDgnFile().GetTextStyles();

            foreach (var tx_style in tx_styles)
            {
                if (tx_style.Name.ToLower() == (TextStyleName).ToLower())
                {
                    return tx_style;
                }
            }

            return null;
        }
        #endregion
        /// <summary>
        /// Offers only .xlsx files; cancelling the dialog leaves the text box unchanged.
        /// </summary>
        private void btn_Browse_Click(object sender, EventArgs e)
        {
            OpenFileDialog fileBrowser = new OpenFileDialog();
            fileBrowser.Filter = "Rebar Output Files|*.xlsx";
            if (fileBrowser.ShowDialog() == DialogResult.OK)
            {
                txtbox_InputFile.Text = fileBrowser.FileName;
            }
        }

        private void btn_Cancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Disposes the component container when present, then lets the base form release its own
        /// resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and positions the four controls and wires the three Click handlers, so renaming a
        /// handler means updating its line here.
        /// </summary>
        private void InitializeComponent()
        {
            this.btn_Browse = new Button();
            this.txtbox_InputFile = new TextBox();
            this.btn_Input = new Button();
            this.btn_Cancel = new Button();
            this.SuspendLayout();
            // 
            // btn_Browse
            // 
            this.btn_Browse.Location = new System.Drawing.Point(363, 27);
            this.btn_Browse.Name = "btn_Browse";
            this.btn_Browse.Size = new System.Drawing.Size(61, 23);
            this.btn_Browse.TabIndex = 0;
            this.btn_Browse.Text = "Browse";
            this.btn_Browse.UseVisualStyleBackColor = true;
            this.btn_Browse.Click += new EventHandler(this.btn_Browse_Click);
            // 
            // txtbox_InputFile
            // 
            this.txtbox_InputFile.Location = new System.Drawing.Point(12, 29);
            this.txtbox_InputFile.Name = "txtbox_InputFile";
            this.txtbox_InputFile.Size = new System.Drawing.Size(345, 20);
            this.txtbox_InputFile.TabIndex = 1;
            // 
            // btn_Input
            // 
            this.btn_Input.Location = new System.Drawing.Point(256, 76);
            this.btn_Input.Name = "btn_Input";
            this.btn_Input.Size = new System.Drawing.Size(101, 23);
            this.btn_Input.TabIndex = 2;
            this.btn_Input.Text = "Input to DGN";
            this.btn_Input.UseVisualStyleBackColor = true;
            this.btn_Input.Click += new EventHandler(this.btn_Input_Click);
            // 
            // btn_Cancel
            // 
            this.btn_Cancel.Location = new System.Drawing.Point(363, 76);
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.Size = new System.Drawing.Size(61, 23);
            this.btn_Cancel.TabIndex = 3;
            this.btn_Cancel.Text = "Cancel";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            this.btn_Cancel.Click += new EventHandler(this.btn_Cancel_Click);
            // 
            // SelectFileToConvertForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(436, 111);
            this.Controls.Add(this.btn_Cancel);
            this.Controls.Add(this.btn_Input);
            this.Controls.Add(this.txtbox_InputFile);
            this.Controls.Add(this.btn_Browse);
            this.Name = "SelectFileToConvertForm";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
