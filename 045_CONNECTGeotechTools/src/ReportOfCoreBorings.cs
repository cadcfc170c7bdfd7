/*
 * Builds a core-boring report in MicroStation from a boring spreadsheet. CreateReport gathers the
 * dialog options, checks and reads the file, and hands the borings to DrawBorings, which makes one
 * drawing model per sheet and calls DrawSheet for each slice of borings. DrawSheet has
 * DrawSingleBoreHole build every boring's elements in memory around one common origin, measures
 * their X extent, shifts them side by side, adds them to the model and draws an elevation scale on
 * each side. Heights follow one rule throughout: feet times UorPerMaster times
 * yScaleExaggeration/100, measured down from the sheet's top elevation at Y 0.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.GeotechnicalData;
using System.Windows.Forms;
using MicroStationDGN = Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET.InteropServices;

namespace CONNECTGeotechTools
{
    /// <summary>
    /// Has only static members, so nothing carries over between runs except the user settings saved
    /// to Properties.Settings and the elements written to the design file.
    /// </summary>
    internal class ReportOfCoreBorings
    {
        /// <summary>
        /// Entry point for the command. The scale list is built before the saved settings are
        /// loaded so the stored scale name can be found in it. Settings are saved only after
        /// DrawBorings returns, so a failed run keeps the last stored choices. Nothing is drawn
        /// when the dialog is cancelled.
        /// </summary>
        public static void CreateReport()
        {
            BoreHoles boreHoles = new BoreHoles();
            try
            {
                // IsValidSpreadSheet fills this with one message per problem it finds; the list is
                // shown only when validation fails.
                List<string> errorList = new List<string>();

                FormReportOfCoreBorings coreBoringDialog = new FormReportOfCoreBorings();

                BuildScaleList(coreBoringDialog.comboBoxScaleList);
                LoadUserDialogSettings(coreBoringDialog);

                if (coreBoringDialog.ShowDialog() == DialogResult.OK)
                {
                    // IOException is caught before the general handler, so a spreadsheet locked by
                    // another program gets its own message naming the file. Any other failure
                    // while reading or drawing shows the exception's message.
                    try
                    {
                        // Validation runs before any boring data is read, so a file with problems
                        // produces only the error list and no drawing.
                        if (BoreHoles.IsValidSpreadSheet(coreBoringDialog.textBoxFilename.Text, errorList))
                        {
                            boreHoles = BoreHoles.GetBoreHoleData(coreBoringDialog.textBoxFilename.Text);

                            CoreBoringSettings coreBoringSettings = new CoreBoringSettings();

                            // TryParse leaves 0 in a field whose text is not a number; for
                            // example, typing "abc" for borings per sheet gives
                            // numberOfBoringsPerSheet 0.
                            int.TryParse(coreBoringDialog.textBoxNumberOfBorings.Text, out coreBoringSettings.numberOfBoringsPerSheet);
                            double.TryParse(coreBoringDialog.textBoxYScale.Text, out coreBoringSettings.yScaleExaggeration);
                            double.TryParse(coreBoringDialog.textBoxPatternAdjust.Text, out coreBoringSettings.adjustPatternDensity);
                            coreBoringSettings.suppressLabTestLabels = coreBoringDialog.checkBoxSuppressLabLabels.Checked;
                            coreBoringSettings.reduceLatTestTextSize = coreBoringDialog.checkBoxReduceLabTextSize.Checked;
                            coreBoringSettings.boringDataInputFilename = coreBoringDialog.textBoxFilename.Text;
                            coreBoringSettings.structuralReport = coreBoringDialog.radioButtonStructures.Checked;
                            // SelectedValue is the chosen Scale's Value, which BuildScaleList took
                            // from the ScaleDefinition Prescale. When nothing is selected it is
                            // null, the unboxing cast throws, and the inner catch reports that in
                            // a message box.
                            coreBoringSettings.annotationScale = (double)coreBoringDialog.comboBoxScaleList.SelectedValue;

                            // Sets the annotation scale on the model that is active when the
                            // command runs; DrawBorings repeats this key-in on every sheet model
                            // it creates.
                            string keyin = "model set annotationscale " + coreBoringSettings.annotationScale.ToString();
                            Session.Instance.Keyin(keyin);

                            string currentTextStyle = Settings.TextStyleName;

                            DrawBorings(boreHoles, coreBoringSettings);

                            SaveUserDialogSettings(coreBoringDialog);
                        }
                        else
                        {
                            // On a validation failure a modeless error list opens with one grid
                            // row per message, and nothing is drawn or saved.
                            FormCoreBoringErrors errorDialog = new FormCoreBoringErrors();

                            foreach (string message in errorList)
                            {
                                errorDialog.dataGridViewErrors.Rows.Add(new string[] { message });
                            }

                            errorDialog.Show();
                        }
                    }
                    catch (IOException)
                    {
                        MessageBox.Show("Error: \r\n" + coreBoringDialog.textBoxFilename.Text + "is open in another application", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    catch (Exception ex)
                    {
                        MessageBox.Show("Error: \r\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Copies the saved Properties.Settings values into the dialog controls. The structures and
        /// roadway radio buttons are set together from the single StructuralReport flag, so exactly
        /// one of them ends up checked.
        /// </summary>
        public static void LoadUserDialogSettings(FormReportOfCoreBorings coreBoringDialog)
        {
            if (Properties.Settings.Default.StructuralReport)
            {
                coreBoringDialog.radioButtonStructures.Checked = true;
                coreBoringDialog.radioButtonRoadway.Checked = false;
            }
            else
            {
                coreBoringDialog.radioButtonStructures.Checked = false;
                coreBoringDialog.radioButtonRoadway.Checked = true;
            }

            try
            {
                // FindStringExact returns -1 when the saved scale name is not in the list, and
                // that clears the default 1"=30' selection made by BuildScaleList. The try block
                // keeps a failure here from stopping the remaining fields from loading.
                coreBoringDialog.comboBoxScaleList.SelectedIndex = coreBoringDialog.comboBoxScaleList.FindStringExact(Properties.Settings.Default.Scale);
            }
            catch { }
            // The text boxes receive the stored strings as they are; they are parsed only in
            // CreateReport.
            coreBoringDialog.textBoxNumberOfBorings.Text = Properties.Settings.Default.BorePerSheet;
            coreBoringDialog.textBoxYScale.Text = Properties.Settings.Default.VerticalExaggeration;
            coreBoringDialog.textBoxPatternAdjust.Text = Properties.Settings.Default.PatternDensity;
            coreBoringDialog.checkBoxSuppressLabLabels.Checked = Properties.Settings.Default.SuppressLabTest;
            coreBoringDialog.checkBoxReduceLabTextSize.Checked = Properties.Settings.Default.ReduceLabText;
        }

        /// <summary>
        /// Writes the dialog state back to Properties.Settings and persists it with Save(), so the
        /// next LoadUserDialogSettings call restores it. Text box contents are stored as raw
        /// strings without parsing.
        /// </summary>
        public static void SaveUserDialogSettings(FormReportOfCoreBorings coreBoringDialog)
        {
            if (coreBoringDialog.radioButtonStructures.Checked)
            {
                Properties.Settings.Default.StructuralReport = true;
            }
            else
            {
                Properties.Settings.Default.StructuralReport = false;
            }
            try
            {
                // Stores the combo box's displayed text, which is the scale name rather than its
                // numeric value, so that LoadUserDialogSettings can find it again with
                // FindStringExact.
                Properties.Settings.Default.Scale = coreBoringDialog.comboBoxScaleList.Text;
            }
            catch { }
            Properties.Settings.Default.BorePerSheet = coreBoringDialog.textBoxNumberOfBorings.Text;
            Properties.Settings.Default.VerticalExaggeration = coreBoringDialog.textBoxYScale.Text;
            Properties.Settings.Default.PatternDensity = coreBoringDialog.textBoxPatternAdjust.Text;
            Properties.Settings.Default.SuppressLabTest = coreBoringDialog.checkBoxSuppressLabLabels.Checked;
            Properties.Settings.Default.ReduceLabText = coreBoringDialog.checkBoxReduceLabTextSize.Checked;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Fills the combo box with one Scale per definition enumerated by a ScaleCollection built
        /// with default iterator options. The binding shows Name and returns Value, so the dialog
        /// lists scale names while CreateReport reads the numeric prescale.
        /// </summary>
        private static void BuildScaleList(ComboBox scaleComboBox)
        {
            List<Scale> scaleList = new List<Scale>();
            ScaleIteratorOptions scaleIteratorOptions = new ScaleIteratorOptions();

            ScaleCollection activeModelScaleCollection = new ScaleCollection(scaleIteratorOptions);

            foreach (ScaleDefinition activeModelScale in activeModelScaleCollection)
            {
                Scale scale = new Scale();
                scale.Name = activeModelScale.Name;
                scale.Value = activeModelScale.Prescale;
                scaleList.Add(scale);
            }

            scaleComboBox.DataSource = scaleList;
            scaleComboBox.DisplayMember = "Name";
            scaleComboBox.ValueMember = "Value";
            // Preselects the scale named 1"=30'. If no definition has exactly that name,
            // FindStringExact gives -1 and no scale is selected.
            scaleComboBox.SelectedIndex = scaleComboBox.FindStringExact("1\"=30'");
        }

        /// <summary>
        /// Splits the borings into consecutive groups of numberOfBoringsPerSheet, in list order,
        /// and draws each group into its own newly created drawing model.
        /// </summary>
        private static void DrawBorings(BoreHoles boreHoles, CoreBoringSettings coreBoringSettings)
        {
            // The array gives DrawSheet and GetSheetElevationExtents index access by boring
            // number.
            BoreHoleData[] boreHoleDataArray = boreHoles.boreHoleDataList.ToArray();

            // Sheets are the boring count divided by borings per sheet, rounded up; for example
            // 5 borings at 2 per sheet gives 2.5, which becomes 3 sheets.
            double preNumberOfSheets = boreHoles.boreHoleDataList.Count / (double)coreBoringSettings.numberOfBoringsPerSheet;
            double numberOfSheets = Math.Ceiling(preNumberOfSheets);

            // An empty boring list gives 0 sheets; this forces at least one sheet model to be
            // created.
            if (numberOfSheets < 1)
            {
                numberOfSheets = 1;
            }

            int firstBoringNumber = 0;
            int lastBoringNumber = 0;
            double sheetRight = 0;

            // sheetNumber runs from 0 to numberOfSheets - 1. For 3 sheets that is 0, 1 and 2,
            // which names the models BoreHoleSheet1 to BoreHoleSheet3.
            for (int sheetNumber = 0; sheetNumber <= numberOfSheets - 1; sheetNumber++)
            {
                string modelName = "BoreHoleSheet" + (sheetNumber + 1).ToString();

                // The model is created and then made active before anything is drawn, because
                // every element in the drawing methods is built in
                // Session.Instance.GetActiveDgnModel(). Reordering these key-ins would put a
                // sheet's elements into another model.
                string keyIn = "model create drawing " + modelName;
                Session.Instance.Keyin(keyIn);

                keyIn = "model active " + modelName;
                Session.Instance.Keyin(keyIn);

                // The annotation scale is set on each new sheet model before drawing, because
                // PlaceWaterCells reads AnnotationScaleFactor from the active model to size its
                // cells.
                keyIn = "model set annotationscale " + coreBoringSettings.annotationScale.ToString();
                Session.Instance.Keyin(keyIn);

                keyIn = "annotationscale change " + coreBoringSettings.annotationScale.ToString();
                Session.Instance.Keyin(keyIn);

                // Example with 5 borings at 2 per sheet: sheet 0 gets indexes 0–1, sheet 1 gets
                // 2–3, and sheet 2 computes 4–5, which the check below clamps to 4, leaving one
                // boring on the last sheet.
                firstBoringNumber = sheetNumber * coreBoringSettings.numberOfBoringsPerSheet;
                lastBoringNumber = firstBoringNumber + coreBoringSettings.numberOfBoringsPerSheet - 1;

                if (lastBoringNumber > boreHoles.boreHoleDataList.Count - 1)
                {
                    lastBoringNumber = boreHoles.boreHoleDataList.Count - 1;
                }

                // DrawSheet writes that sheet's total width back into sheetRight; each DrawSheet
                // call starts its own placement from 0.
                DrawSheet(firstBoringNumber, lastBoringNumber, sheetNumber, boreHoleDataArray, coreBoringSettings, ref sheetRight);
            }

            MessageBox.Show("Drawing Complete");
        }

        /// <summary>
        /// Draws borings firstBoringNumber through lastBoringNumber, inclusive, on the active model
        /// in three phases. First it builds each boring off-model at the same origin. Next it
        /// shifts each boring right by the running width and adds it to the model. Last it draws
        /// the two elevation scales spanning the sheet's rounded elevation range.
        /// </summary>
        private static void DrawSheet(int firstBoringNumber, int lastBoringNumber, int currentSheet, BoreHoleData[] boreHoleDataArray, CoreBoringSettings coreBoringSettings, ref double sheetRight)
        {
            #region calculate sheet variables
            // The sheet's rounded top elevation becomes Y 0 for every boring on the sheet, so
            // borings with different ground elevations share one vertical datum.
            DoubleMinMax sheetElevationExtent = GetSheetElevationExtents(firstBoringNumber, lastBoringNumber, boreHoleDataArray);

            double currentSheetRight = 0;
            double locationRows = 0;

            // Height of the scales in feet before exaggeration; for example, extents of 10 to 50
            // give 40.
            double trueElevationExtent = sheetElevationExtent.Max - sheetElevationExtent.Min;

            double majorTickLength = coreBoringSettings.MajorTickLength;
            double minorTickLength = coreBoringSettings.MinorTickLength;

            #region get text style info
            double textHeight = 0.0065;
            coreBoringSettings.textStyle.GetProperty(TextStyleProperty.Height, out textHeight);

            double textRowDistance = 0.5;
            coreBoringSettings.textStyle.GetProperty(TextStyleProperty.LineSpacingFactor, out textRowDistance);
            #endregion

            DPoint3d currentBoreHoleOrigin = new DPoint3d(0, 0, 0);
            DPoint3d cellRightPoint = new DPoint3d(20 * Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster, 0, 0);

            DPoint3d scalePoint = new DPoint3d(0, 0, 0);
            DPoint3d bottomScalePoint = new DPoint3d(0, 0, 0);

            // Converts master units to storage units. Every length in the settings, such as tick
            // lengths and bore width, is in master units and is multiplied by this before use.
            double unitsPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            #endregion

            List<BoreHoleElementContainer> boreHoleElementsList = new List<BoreHoleElementContainer>();

            #region Draw each bore hole, seperately from its final placement
            // Every boring is built at the same start point, majorTickLength master units right of
            // X 0, because scalePoint is still at the origin here. Only the later transform
            // separates the borings.
            for (int currentBoringNumber = firstBoringNumber; currentBoringNumber <= lastBoringNumber; currentBoringNumber++)
            {
                cellRightPoint = new DPoint3d(scalePoint.X + majorTickLength * unitsPerMaster, 0, 0);

                BoreHoleElementContainer boreHoleElementContainer = DrawSingleBoreHole(cellRightPoint, boreHoleDataArray[currentBoringNumber],
                                                                    coreBoringSettings, sheetElevationExtent);

                boreHoleElementsList.Add(boreHoleElementContainer);
            }
            #endregion

            #region Move bore hole into final position
            // The transform uses currentSheetRight before that value is advanced for the next
            // boring, so the first boring moves right by only half a major tick.
            for (int currentBoring = 0; currentBoring < boreHoleElementsList.Count; currentBoring++)
            {
                DTransform3d cellTransform = DTransform3d.FromTranslation(currentSheetRight + (majorTickLength / 2.0) * unitsPerMaster, 0, 0);
                TransformInfo transInfo = new TransformInfo(cellTransform);

                // Between two borings the step is this boring's RightLimit, plus the magnitude of
                // the next boring's LeftLimit, plus a gap: BoreHoleWidth for structural reports
                // and MinorTickLength for roadway ones. Example with UorPerMaster 1000, RightLimit
                // 30000, next LeftLimit -12000 and BoreHoleWidth 5: the step is 30000 + 12000 +
                // 5000 = 47000.
                if (currentBoring < boreHoleElementsList.Count - 1)
                {
                    if (coreBoringSettings.structuralReport)
                    {
                        currentSheetRight = currentSheetRight + boreHoleElementsList[currentBoring].RightLimit + Math.Abs(boreHoleElementsList[currentBoring + 1].LeftLimit) + coreBoringSettings.BoreHoleWidth * unitsPerMaster;
                    }
                    else
                    {
                        currentSheetRight = currentSheetRight + boreHoleElementsList[currentBoring].RightLimit + Math.Abs(boreHoleElementsList[currentBoring + 1].LeftLimit) + coreBoringSettings.MinorTickLength * unitsPerMaster;
                    }

                }
                else
                {
                    // After the last boring the running width gains only its RightLimit and one
                    // BoreHoleWidth; the right scale's position is derived from this total.
                    currentSheetRight = currentSheetRight + boreHoleElementsList[currentBoring].RightLimit + coreBoringSettings.BoreHoleWidth * unitsPerMaster;
                }

                // Elements reach the model only here, after translation. DrawSingleBoreHole leaves
                // them unadded so their ranges can be measured first.
                foreach (Element element in boreHoleElementsList[currentBoring].elementList)
                {
                    element.ApplyTransform(transInfo);
                    element.AddToModel();
                }
                // This uses the same condition under which DrawSingleBoreHole calls DrawLabText,
                // so noteList is empty in every other case.
                if (coreBoringSettings.structuralReport && !coreBoringSettings.suppressLabTestLabels)
                {
                    foreach (NoteElement noteElement in boreHoleElementsList[currentBoring].noteList)
                    {
                        noteElement.leaderElement.ApplyTransform(transInfo);
                        noteElement.notCellHeaderElement.ApplyTransform(transInfo);
                    }
                }
            }
            #endregion

            #region Draw scales
            // The left scale sits half a bore width left of the first boring's left limit,
            // measured in the boring's pre-shift coordinates. Its top is at Y 0, which is the
            // sheet's top elevation.
            scalePoint.X = boreHoleElementsList[0].LeftLimit - coreBoringSettings.BoreHoleWidth / 2.0 * unitsPerMaster;
            DrawScale(scalePoint, trueElevationExtent, coreBoringSettings, sheetElevationExtent.Max, Side.Left);
            // The right scale is offset from the left one by the full running width, the last
            // boring's left overhang and two bore widths.
            scalePoint.X = scalePoint.X + currentSheetRight + Math.Abs(boreHoleElementsList[boreHoleElementsList.Count - 1].LeftLimit) + coreBoringSettings.BoreHoleWidth * 2.0 * unitsPerMaster;
            DrawScale(scalePoint, trueElevationExtent, coreBoringSettings, sheetElevationExtent.Max, Side.Right);
            #endregion

            // Fits the view to the model's contents once the sheet has been drawn.
            Session.Instance.Keyin("fit view extended");

            sheetRight = currentSheetRight;
        }

        private static void DrawCasing(double casingLength, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElementIds)
        {
            DPoint3d endPoint = currentBoreHoleOrigin;
            DPoint3d casingBottom = new DPoint3d(endPoint.X, endPoint.Y - (casingLength * coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0.0);
            DSegment3d pipeLine = new DSegment3d(endPoint, casingBottom);
            LineElement pipeElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, pipeLine);
            SetElementProperties(pipeElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 6, "ByLevel");
            boreHoleElementIds.Add(pipeElement);

            endPoint = new DPoint3d(endPoint.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster, endPoint.Y, 0.0);
            casingBottom = new DPoint3d(endPoint.X, casingBottom.Y, 0.0);
            pipeLine = new DSegment3d(endPoint, casingBottom);
            pipeElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, pipeLine);
            SetElementProperties(pipeElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 6, "ByLevel");
            boreHoleElementIds.Add(pipeElement);
        }

        /// <summary>
        /// Draws the top-of-boring line and, for structural reports, an "N" label. In roadway
        /// reports nothing is added to the list.
        /// </summary>
        private static void DrawTopOfBoring(DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            //tic line
            DPoint3d startPoint = currentBoreHoleOrigin;
            // The line overhangs the column by MajorTickLength on both sides. It runs from the
            // origin X minus one major tick to the origin X plus BoreHoleWidth plus one major
            // tick.
            startPoint.X = startPoint.X - coreBoringSettings.MajorTickLength * unitsPerMaster;
            DPoint3d endPoint = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster
                + coreBoringSettings.MajorTickLength * unitsPerMaster, startPoint.Y, 0.0);

            DSegment3d topSoilBox = new DSegment3d(startPoint, endPoint);
            LineElement topSoilBoxElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, topSoilBox);
            SetElementProperties(topSoilBoxElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

            if (coreBoringSettings.structuralReport)
            {
                boreHoleElements.Add(topSoilBoxElement);
            }

            #region North Arrow
            if (coreBoringSettings.structuralReport)
            {
                DgnTextStyle textStyle = coreBoringSettings.textStyle;
                string keyIn = "textstyle active " + textStyle.Name;

                // Left-baseline justification is set on the settings text style before the text
                // block is built from it; each text method in this class sets its own
                // justification the same way.
                textStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftBaseline);
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock textBlock = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

                textBlock.AppendText("N");

                double textHeight;
                textStyle.GetProperty(TextStyleProperty.Height, out textHeight);

                // The "N" sits at the left end of the line, raised a quarter of MinorTickLength
                // above it.
                textBlock.SetUserOrigin(new DPoint3d(startPoint.X,
                                        startPoint.Y + coreBoringSettings.MinorTickLength / 4 * unitsPerMaster, 0.0));

                TextElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextElement;
                SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                boreHoleElements.Add(textElement);
            }

            #endregion
        }

        /// <summary>
        /// Labels one blow-count reading at its depth, which is the boring top minus Depth ×
        /// UorPerMaster × yScaleExaggeration/100. It returns leftPt with X lowered to the label's
        /// left edge when the label reaches further left. A reading with an empty BlowCount draws
        /// nothing and returns leftPt unchanged.
        /// </summary>
        private static DPoint3d DrawBlowCountTickMarks(DPoint3d tickPointOrigin, CoreBoringSettings coreBoringSettings, BlowCountData blowCountData, double unitsPerMaster, DPoint3d leftPt, List<Element> boreHoleElements)
        {

            double space = coreBoringSettings.MinorTickLength * unitsPerMaster;


            DPoint3d minorTickElevationPoint = new DPoint3d(tickPointOrigin.X, tickPointOrigin.Y - (blowCountData.Depth * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100)), 0.0);
            DPoint3d minorTick = new DPoint3d(minorTickElevationPoint.X - space, minorTickElevationPoint.Y, 0.0);

            // In structural reports a tick runs MinorTickLength left from the column's left edge,
            // and the count is right-justified one master unit beyond the tick's end.
            if (coreBoringSettings.structuralReport)
            {
                if (!string.IsNullOrEmpty(blowCountData.BlowCount))
                {
                    DSegment3d tickMarkArm = new DSegment3d(minorTickElevationPoint, minorTick);

                    LineElement tickMark = new LineElement(Session.Instance.GetActiveDgnModel(), null, tickMarkArm);
                    SetElementProperties(tickMark, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                    boreHoleElements.Add(tickMark);


                    DgnTextStyle blowCountTextStyle = coreBoringSettings.textStyle;
                    string keyIn = "textstyle active " + blowCountTextStyle.Name;

                    // Right-middle justification makes the count end at its origin and extend
                    // leftward, away from the column.
                    blowCountTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.RightMiddle);
                    Session.Instance.GetActiveDgnModel().SaveModelSettings();

                    TextBlock textBlock = new TextBlock(blowCountTextStyle, Session.Instance.GetActiveDgnModel());

                    string blowCount = blowCountData.BlowCount;
                    textBlock.AppendText(blowCount);

                    textBlock.SetUserOrigin(new DPoint3d(minorTick.X - (1 * unitsPerMaster), minorTick.Y, 0.0));

                    TextElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextElement;
                    SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                    boreHoleElements.Add(textElement);

                    DRange3d textRange;
                    // The label's range is measured after it is created so the caller can track
                    // how far blow-count text extends left of the column.
                    textElement.CalcElementRange(out textRange);

                    if (textRange.Low.X < leftPt.X)
                    {
                        leftPt.X = textRange.Low.X;
                    }

                    return leftPt;
                }
            }
            else
            {
                if (!string.IsNullOrEmpty(blowCountData.BlowCount))
                {
                    // Roadway reports draw no tick. The count starts 0.625 × BoreHoleWidth right
                    // of the origin, just past the half-width roadway column. With BoreHoleWidth 4
                    // the column ends at 2 and the text starts at 2.5 master units.
                    minorTickElevationPoint.X = minorTickElevationPoint.X + coreBoringSettings.BoreHoleWidth / 2.0 * 1.25 * unitsPerMaster;

                    DgnTextStyle blowCountTextStyle = coreBoringSettings.textStyle;
                    string keyIn = "textstyle active " + blowCountTextStyle.Name;

                    // Left-middle justification makes the count extend rightward, away from the
                    // column.
                    blowCountTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftMiddle);
                    Session.Instance.GetActiveDgnModel().SaveModelSettings();

                    TextBlock textBlock = new TextBlock(blowCountTextStyle, Session.Instance.GetActiveDgnModel());

                    string blowCount = blowCountData.BlowCount;
                    textBlock.AppendText(blowCount);

                    textBlock.SetUserOrigin(minorTickElevationPoint);

                    TextElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextElement;
                    SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                    boreHoleElements.Add(textElement);

                    DRange3d textRange;
                    textElement.CalcElementRange(out textRange);

                    if (textRange.Low.X < leftPt.X)
                    {
                        leftPt.X = textRange.Low.X;
                    }

                    return leftPt;
                }
            }


            return leftPt;
        }

        /// <summary>
        /// Places one shared cell named cellName at cellOrigin, scaled uniformly by the active
        /// model's AnnotationScaleFactor, and appends it to boreHoleElements without adding it to
        /// the model. The cell library is attached through the COM interop application before
        /// either cell is created.
        /// </summary>
        static void PlaceWaterCells(string cellName, string cellLibraryName, DPoint3d cellOrigin, List<Element> boreHoleElements)
        {
            Bentley.Interop.MicroStationDGN.Application app = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            app.AttachCellLibrary(cellLibraryName, MicroStationDGN.MsdConversionMode.Never);

            MicroStationDGN.Point3d originPt;
            originPt.X = 0.0;
            originPt.Y = 0.0;
            originPt.Z = 0.0;

            MicroStationDGN.Point3d scalePt;
            scalePt.X = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            scalePt.Y = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            scalePt.Z = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;

            double cellScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;

            // A COM shared cell with the same name is created at the origin, added to the active
            // model and removed straight away. Only the .NET SharedCellElement built below is kept
            // in the list.
            MicroStationDGN.SharedCellElement tempObj = app.CreateSharedCellElement2(cellName, originPt, scalePt, false, app.Matrix3dIdentity());

            app.ActiveModelReference.AddElement(tempObj);
            app.ActiveModelReference.RemoveElement(tempObj);

            DPoint3d waterCellScale = new DPoint3d(cellScale, cellScale, cellScale);

            SharedCellElement wetSoil = new SharedCellElement(Session.Instance.GetActiveDgnModel(), null, cellName, cellOrigin, DMatrix3d.Identity, waterCellScale);

            boreHoleElements.Add(wetSoil);
        }

        /// <summary>
        /// Builds every element of one boring relative to startPoint without adding any of them to
        /// the model. It returns them with the lowest and highest X of their ranges so that
        /// DrawSheet can space the borings. Parts are drawn in this order: casing, top line and
        /// header, strata and footer, blow counts, water cells, then lab notes.
        /// </summary>
        private static BoreHoleElementContainer DrawSingleBoreHole(DPoint3d startPoint, BoreHoleData boreHoleData,
                                            CoreBoringSettings coreBoringSettings, DoubleMinMax minMaxElevation)
        {
            BoreHoleElementContainer boreHoleElementContainer = new BoreHoleElementContainer();
            List<Element> boreHoleElements = new List<Element>();
            List<NoteElement> noteElements = new List<NoteElement>();

            DPoint3d tickPoint = startPoint;
            DPoint3d scalePoint = startPoint;
            double space = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            #region Top Left Corner Column Soil Box Off
            // The boring top is lowered below the sheet's Y 0 by its distance from the sheet's top
            // elevation. Example: sheet top 50, boring elevation 42, yScaleExaggeration 100 and
            // UorPerMaster 1000 give a top Y of -8 × 1000 × 1 = -8000.
            double elevationChange = (minMaxElevation.Max - boreHoleData.headerFooterData.Elevation);

            DPoint3d currentBoreHoleOrigin = new DPoint3d(startPoint.X, startPoint.Y - elevationChange * space * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
            DPoint3d leftPt = currentBoreHoleOrigin;
            DPoint3d rightPt = currentBoreHoleOrigin;
            #endregion

            #region Draw casing
            if (boreHoleData.headerFooterData.CasingLength > 0)
            {
                DrawCasing(boreHoleData.headerFooterData.CasingLength, currentBoreHoleOrigin, coreBoringSettings, space, boreHoleElements);
            }
            #endregion

            #region Draw Top of Soil Box

            //tic line
            DPoint3d startPoint2 = currentBoreHoleOrigin;
            // Only endPoint2 is passed on, and DrawSoilBoxes reads just its Y, which equals the
            // boring top. That Y is the reference for the positions of "[D=" descriptions.
            startPoint2.X = startPoint2.X - coreBoringSettings.MajorTickLength * space;
            DPoint3d endPoint2 = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * space
                + coreBoringSettings.MajorTickLength * space, startPoint2.Y, 0.0);

            #region Top bore hole lines
            DrawTopOfBoring(currentBoreHoleOrigin, coreBoringSettings, space, boreHoleElements);
            DrawBoringHeaderText(boreHoleData, currentBoreHoleOrigin, coreBoringSettings, space, boreHoleElements);
            #endregion
            #endregion

            #region Draw start and end of stratigraphy
            // rightPt comes back as the bottom centre of the last stratum box, which becomes the
            // anchor for the footer text.
            DrawSoilBoxes(boreHoleData, currentBoreHoleOrigin, coreBoringSettings, space, boreHoleElements, endPoint2, out rightPt);

            // Stratum depths are cumulative from the top, so the termination elevation is the
            // ground elevation minus the last stratum's Depth; for example, 42 - 35 gives 7. This
            // line requires at least one stratum.
            string terminationDepth = (boreHoleData.headerFooterData.Elevation - boreHoleData.stratumDataList[boreHoleData.stratumDataList.Count() - 1].Depth).ToString();
            if (coreBoringSettings.structuralReport)
            {
                DrawBoringFooterText(boreHoleData, rightPt, coreBoringSettings, terminationDepth, space, boreHoleElements);
            }

            #endregion

            //blow counts
            DRange3d blowCountRange;
            double blowCountMinPoint = 999999;
            double blowCountMaxPoint = -999999;

            // Blow counts are placed in list order; the returned point only tracks the leftmost
            // label X.
            foreach (BlowCountData blowCountData in boreHoleData.blowCountDataList)
            {
                scalePoint = DrawBlowCountTickMarks(currentBoreHoleOrigin, coreBoringSettings, blowCountData, space, scalePoint, boreHoleElements);
            }

            PlaceWaterLevelCells(boreHoleData, currentBoreHoleOrigin, coreBoringSettings, space, boreHoleElements);

            if (!coreBoringSettings.suppressLabTestLabels && coreBoringSettings.structuralReport) 
            {
                DrawLabText(currentBoreHoleOrigin, boreHoleData, coreBoringSettings, space, boreHoleElements, noteElements);
            }

            #region Get X Bounding Box
            // The ±999999 sentinels are replaced by the first element's range. If no element is a
            // DisplayableElement, the sentinels remain and become the limits.
            blowCountRange = new DRange3d();
            blowCountMinPoint = 999999;
            blowCountMaxPoint = -999999;

            foreach (Element element in boreHoleElements)
            {
                DisplayableElement displayableElement = element as DisplayableElement;

                if (displayableElement != null)
                {
                    displayableElement.CalcElementRange(out blowCountRange);

                    if (blowCountRange.Low.X < blowCountMinPoint)
                        blowCountMinPoint = blowCountRange.Low.X;

                    if (blowCountRange.High.X > blowCountMaxPoint)
                        blowCountMaxPoint = blowCountRange.High.X;

                }
            }

            #endregion

            // The limits are in the pre-shift coordinates around startPoint, which is how
            // DrawSheet combines them with its running offset.
            boreHoleElementContainer.LeftLimit = blowCountMinPoint;
            boreHoleElementContainer.RightLimit = blowCountMaxPoint;

            boreHoleElementContainer.elementList = boreHoleElements;
            boreHoleElementContainer.noteList = noteElements;

            return boreHoleElementContainer;
        }

        /// <summary>
        /// For each lab-test record, draws a bracket left of the column spanning StartDepth to
        /// EndDepth, plus a note whose leader starts at the bracket's middle. The bracket sits
        /// (BoreHoleWidth + MajorTickLength) master units left of the boring origin. Its ends are
        /// ticks MinorTickLength long, and its spine runs down |EndDepth − StartDepth| feet after
        /// exaggeration.
        /// </summary>
        private static void DrawLabText(DPoint3d startPoint, BoreHoleData boreHoleData, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements, List<NoteElement> noteElements)
        {
            foreach (LabTestingData labTestingData in boreHoleData.labTestingDataList)
            {
                DPoint3d labTestOrigin = new DPoint3d(startPoint.X - (coreBoringSettings.BoreHoleWidth + coreBoringSettings.MajorTickLength) * unitsPerMaster,
                             startPoint.Y - (labTestingData.StartDepth * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100)), 0.0);

                DPoint3d labTestOriginTickEnd = new DPoint3d(labTestOrigin.X - coreBoringSettings.MinorTickLength * unitsPerMaster, labTestOrigin.Y, 0.0);

                DSegment3d labRangeBeginningTick = new DSegment3d(labTestOrigin, labTestOriginTickEnd);
                LineElement labRangeBeginningTickElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, labRangeBeginningTick);
                SetElementProperties(labRangeBeginningTickElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
                boreHoleElements.Add(labRangeBeginningTickElement);


                // Example: StartDepth 5, EndDepth 7 and yScaleExaggeration 200 give 4 feet of
                // drawn length. With UorPerMaster 1000 the spine is 4000 units long and the note
                // leader starts 2000 units below its top.
                double labRangeTotalDepth = Math.Abs(labTestingData.EndDepth - labTestingData.StartDepth) * (coreBoringSettings.yScaleExaggeration / 100);
                DPoint3d labEndDepthLineStart = new DPoint3d(labTestOriginTickEnd.X, labTestOriginTickEnd.Y, 0.0);
                DPoint3d labEndDepthLineEnd = new DPoint3d(labTestOriginTickEnd.X, labTestOriginTickEnd.Y - (labRangeTotalDepth * unitsPerMaster), 0.0);

                DSegment3d labRangeLine = new DSegment3d(labEndDepthLineStart, labEndDepthLineEnd);
                LineElement labRangeLineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, labRangeLine);
                SetElementProperties(labRangeLineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
                boreHoleElements.Add(labRangeLineElement);


                DPoint3d labRangeEndingTickStart = new DPoint3d(labTestOrigin.X, labTestOriginTickEnd.Y - (labRangeTotalDepth * unitsPerMaster), 0.0);
                DPoint3d labRangeEndingTickEnd = new DPoint3d(labTestOriginTickEnd.X, labTestOriginTickEnd.Y - (labRangeTotalDepth * unitsPerMaster), 0.0);

                DSegment3d labRangeEndingTick = new DSegment3d(labRangeEndingTickStart, labRangeEndingTickEnd);
                LineElement labRangeEndingTickElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, labRangeEndingTick);
                SetElementProperties(labRangeEndingTickElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
                boreHoleElements.Add(labRangeEndingTickElement);




                Symbology symb = new Symbology();
                symb.Color = SymbologyValue.ColorByLevel;
                symb.Weight = SymbologyValue.WeightByLevel;
                symb.Style = (int)SymbologyValue.StyleByLevel;

                FileLevelCache fileLevelCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
                LevelHandle labLevel = fileLevelCache.GetLevelByName(coreBoringSettings.textLevelName, true);

                DirectionFormatter formatter = new DirectionFormatter(Session.Instance.GetActiveDgnModel());

                // The leader runs left by MinorTickLength from the bracket's midpoint, and the
                // text starts another MajorTickLength further left. These three points are also
                // stored in the NoteElement.
                DPoint3d notePoint = new DPoint3d(labTestOriginTickEnd.X, labTestOriginTickEnd.Y - (labRangeTotalDepth / 2.0 * unitsPerMaster), 0.0);
                DPoint3d noteLineEndPoint = new DPoint3d(notePoint.X - coreBoringSettings.MinorTickLength * unitsPerMaster, notePoint.Y, 0.0);
                DPoint3d textStart = new DPoint3d(noteLineEndPoint.X - coreBoringSettings.MajorTickLength * unitsPerMaster, noteLineEndPoint.Y, 0.0);

                DgnTextStyle dgnTextStyle = coreBoringSettings.textStyle;
                string keyIn = "textstyle active " + dgnTextStyle.Name;

                dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftMiddle);

                double textHeight;
                dgnTextStyle.GetProperty(TextStyleProperty.Height, out textHeight);

                double textWidth;
                dgnTextStyle.GetProperty(TextStyleProperty.Width, out textWidth);

                // Height and width are set to 75% for this note's text and restored at the end of
                // the iteration; for example, height 0.1 becomes 0.075 and then returns to 0.1.
                dgnTextStyle.SetProperty(TextStyleProperty.Height, textHeight * 0.75);
                dgnTextStyle.SetProperty(TextStyleProperty.Width, textWidth * 0.75);

                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
                TextBlock labTestText = new TextBlock(dgnTextStyle, dgnModel);

                if (!string.IsNullOrWhiteSpace(labTestingData.StartDepth.ToString()) && !string.IsNullOrWhiteSpace(labTestingData.EndDepth.ToString()))
                {
                    string sample = string.Empty;
                    List<string> labTestTypes = new List<string>();

                    // Equal start and end depths print a single depth, such as "Sample @ 5'".
                    // Otherwise both depths are printed, such as "Sample @ 5' to 7'".
                    if (labTestingData.StartDepth != labTestingData.EndDepth)
                    {
                        sample = "Sample @ " + labTestingData.StartDepth.ToString() + "' to " + labTestingData.EndDepth.ToString() + "'";
                    }
                    else
                    {
                        sample = "Sample @ " + labTestingData.StartDepth.ToString() + "'";
                    }

                    labTestText.AppendText(sample);
                    labTestText.AppendLineBreak();

                    // SampleType decides which literal prefix goes in front of each field,
                    // compared in lower case against "sample", "core" and "undisturbed". Each
                    // non-blank field becomes one line of the note, in the order written. Any
                    // other sample type gets no field lines, only custom labels.
                    if (labTestingData.SampleType.ToLower() == "sample")
                    {
                        if (!string.IsNullOrWhiteSpace(labTestingData.w_REC_omega)) labTestTypes.Add("Õ= " + labTestingData.w_REC_omega);
                        if (!string.IsNullOrWhiteSpace(labTestingData.gamma_RQD_200)) labTestTypes.Add("-200= " + labTestingData.gamma_RQD_200);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cr_gamma_PI)) labTestTypes.Add("PI= " + labTestingData.Cr_gamma_PI);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cc_qu_LL)) labTestTypes.Add("LL= " + labTestingData.Cc_qu_LL);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Calpha_qt_Organic)) labTestTypes.Add("OC%= " + labTestingData.Calpha_qt_Organic);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cv_D50)) labTestTypes.Add("D50= " + labTestingData.Cv_D50);
                    }
                    else if (labTestingData.SampleType.ToLower() == "core")
                    {
                        if (!string.IsNullOrWhiteSpace(labTestingData.w_REC_omega)) labTestTypes.Add("REC%= " + labTestingData.w_REC_omega);
                        if (!string.IsNullOrWhiteSpace(labTestingData.gamma_RQD_200)) labTestTypes.Add("RQD%0= " + labTestingData.gamma_RQD_200);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cr_gamma_PI)) labTestTypes.Add("Ò= " + labTestingData.Cr_gamma_PI);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cc_qu_LL)) labTestTypes.Add("qu= " + labTestingData.Cc_qu_LL);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Calpha_qt_Organic)) labTestTypes.Add("qt= " + labTestingData.Calpha_qt_Organic);
                    }
                    else if (labTestingData.SampleType.ToLower() == "undisturbed")
                    {
                        if (!string.IsNullOrWhiteSpace(labTestingData.w_REC_omega)) labTestTypes.Add("Û= " + labTestingData.w_REC_omega);
                        if (!string.IsNullOrWhiteSpace(labTestingData.gamma_RQD_200)) labTestTypes.Add("Ò= " + labTestingData.gamma_RQD_200);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cr_gamma_PI)) labTestTypes.Add("Cr= " + labTestingData.Cr_gamma_PI);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cc_qu_LL)) labTestTypes.Add("Cc= " + labTestingData.Cc_qu_LL);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Calpha_qt_Organic)) labTestTypes.Add("CÐ= " + labTestingData.Calpha_qt_Organic);
                        if (!string.IsNullOrWhiteSpace(labTestingData.Cv_D50)) labTestTypes.Add("Cv= " + labTestingData.Cv_D50);
                        if (!string.IsNullOrWhiteSpace(labTestingData.OCR_Cr)) labTestTypes.Add("OCR= " + labTestingData.OCR_Cr);
                    }

                    // Custom labels follow the typed fields as "Label Value". An entry with a
                    // blank Label is skipped even when its Value is set.
                    foreach (CustomLabelData customLabel in labTestingData.CustomLabelList)
                    {
                        if (!string.IsNullOrWhiteSpace(customLabel.Label))
                        {
                            labTestTypes.Add(customLabel.Label + " " + customLabel.Value);
                        }
                    }

                    // Every line, including the last, is followed by a line break.
                    for (int loop = 0; loop <= labTestTypes.Count - 1; loop++)
                    {
                        labTestText.AppendText(labTestTypes[loop]);
                        labTestText.AppendLineBreak();
                    }
                }

                // The note constructor fills this in with the leader it creates.
                Element leaderElement = null;
                DPoint3d[] points = { notePoint, noteLineEndPoint, textStart };

                // Both the note header and its leader go into boreHoleElements, so they are
                // shifted and added along with the rest of the boring. They are also kept in a
                // NoteElement together with the text block and leader points.
                NoteCellHeaderElement textElement = new NoteCellHeaderElement(out leaderElement, labTestText, coreBoringSettings.dimensionStyle,
                                                                                 Session.Instance.GetActiveDgnModel(), points);

                labTestText.SetUserOrigin(textStart);

                NoteElement notElement = new NoteElement();

                notElement.textBlock = labTestText;
                notElement.notCellHeaderElement = textElement;
                notElement.leaderElement = leaderElement;


                boreHoleElements.Add(textElement);
                boreHoleElements.Add(leaderElement);

                notElement.points = points;

                noteElements.Add(notElement);

                // The full-size height and width are restored before the next record, so every
                // note starts from the same base size.
                dgnTextStyle.SetProperty(TextStyleProperty.Height, textHeight);
                dgnTextStyle.SetProperty(TextStyleProperty.Width, textWidth);

                Session.Instance.GetActiveDgnModel().SaveModelSettings();

            }
        }

        /// <summary>
        /// Stacks one closed box per stratum downward from the boring top and labels each with its
        /// soil description. Structural columns are BoreHoleWidth wide and filled with a pattern
        /// cell; roadway columns are half as wide and have no pattern. bottomPt returns the bottom
        /// centre of the last box, or (0,0,0) when there are no strata.
        /// </summary>
        private static void DrawSoilBoxes(BoreHoleData boreHoleData, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements, DPoint3d pointRight, out DPoint3d bottomPt)
        {
            DPoint3d bottomPoint = new DPoint3d(0, 0, 0);
            double lastStrataDepth = 0;

            foreach (StratumData stratumData in boreHoleData.stratumDataList)
            {
                DPoint3d[] vertices = new DPoint3d[4];

                if (coreBoringSettings.structuralReport)
                {
                    vertices[0] = new DPoint3d(currentBoreHoleOrigin);
                    vertices[1] = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster, currentBoreHoleOrigin.Y, 0.0);
                    // Each box is (Depth − previous Depth) feet tall after exaggeration. Example:
                    // depths 4 and then 10 with yScaleExaggeration 100 give boxes 4 and 6 feet
                    // tall. The second box starts where the first ended because
                    // currentBoreHoleOrigin moves to vertices[3] after each box.
                    vertices[2] = new DPoint3d(vertices[1].X, vertices[1].Y - ((stratumData.Depth - lastStrataDepth) * unitsPerMaster) * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
                    vertices[3] = new DPoint3d(vertices[0].X, vertices[2].Y, 0.0);

                    bottomPoint = new DPoint3d(vertices[3].X + ((coreBoringSettings.BoreHoleWidth / 2) * unitsPerMaster), vertices[3].Y, 0.0);
                }
                else
                {
                    vertices[0] = new DPoint3d(currentBoreHoleOrigin);
                    vertices[1] = new DPoint3d(currentBoreHoleOrigin.X + ((coreBoringSettings.BoreHoleWidth / 2) * unitsPerMaster), currentBoreHoleOrigin.Y, 0.0);
                    vertices[2] = new DPoint3d(vertices[1].X, vertices[1].Y - ((stratumData.Depth - lastStrataDepth) * unitsPerMaster) * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
                    vertices[3] = new DPoint3d(vertices[0].X, vertices[2].Y, 0.0);

                    // This is half the width of the half-width column, so the bottom point stays
                    // centred. With BoreHoleWidth 4 the column is 2 wide and its centre is 1 unit
                    // right of its left edge.
                    bottomPoint = new DPoint3d(vertices[3].X + ((coreBoringSettings.BoreHoleWidth / 2 / 2) * unitsPerMaster), vertices[3].Y, 0.0);
                }

                ShapeElement element = new ShapeElement(Session.Instance.GetActiveDgnModel(), null, vertices);
                SetElementProperties(element, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                if (coreBoringSettings.structuralReport)
                {
                    bool patternBore;
                    string patternName = GetPatternCellName(stratumData.SoilPattern, out patternBore);

                    PatternParams patternParams = new PatternParams();
                    patternParams.CellName = patternName;
                    // The pattern scale is the annotation scale times the user's density
                    // adjustment; for example, 30 × 1.5 gives 45.
                    patternParams.Scale = coreBoringSettings.annotationScale * coreBoringSettings.adjustPatternDensity;
                    element.AddPattern(patternParams, null, 0);
                }

                boreHoleElements.Add(element);
                currentBoreHoleOrigin = vertices[3];
                lastStrataDepth = stratumData.Depth;

                DgnTextStyle dgnTextStyle = coreBoringSettings.textStyle;
                string keyIn = "textstyle active " + dgnTextStyle.Name;
                // Unlike the other text methods, this one also sends the "textstyle active"
                // key-in, once per stratum.
                Session.Instance.Keyin(keyIn);
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock textBlock = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

                if (coreBoringSettings.structuralReport)
                {
                    if (!string.IsNullOrEmpty(stratumData.SoilDescription))
                    {
                        string soilDescription = stratumData.SoilDescription;

                        // A description starting with "[D=" carries its own depth. For example,
                        // "[D=12.5] Sand" prints "Sand" 12.5 feet below the boring top
                        // (pointRight.Y), 2 master units right of the column, instead of at the
                        // box's middle. If the number does not parse, depth 0 puts the text level
                        // with the boring top.
                        if (soilDescription.StartsWith("[D="))
                        {
                            int bracketEndIndex = soilDescription.IndexOf(']');

                            // When there is no closing bracket, a fixed message replaces the
                            // description and is placed at the box's mid-height, 1 master unit
                            // right of the column.
                            if (bracketEndIndex < 0)
                            {
                                soilDescription = "End closing elevation bracket not found";

                                DPoint3d textLocation = new DPoint3d(vertices[1].X + 1 * unitsPerMaster, vertices[0].Y - ((vertices[0].Y - vertices[3].Y) / 2), 0.0);
                                textBlock.AppendText(soilDescription.TrimStart(' '));
                                textBlock.SetUserOrigin(textLocation);
                            }
                            else
                            {
                                string strElevation = soilDescription.Substring(3, bracketEndIndex - 3);
                                double dElevation = 0;
                                double.TryParse(strElevation, out dElevation);

                                soilDescription = soilDescription.Replace("[D=", "").Replace(strElevation, "").Replace("]", "").TrimStart(' ');

                                DPoint3d textLocation = new DPoint3d(vertices[1].X + 2 * unitsPerMaster, pointRight.Y - (dElevation * unitsPerMaster) * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
                                textBlock.AppendText(soilDescription);
                                textBlock.SetUserOrigin(textLocation);
                            }
                        }

                        else
                        {
                            // Plain descriptions are centred vertically on their box, 2 master
                            // units right of the column.
                            DPoint3d textLocation = new DPoint3d(vertices[1].X + 2 * unitsPerMaster, vertices[0].Y - ((vertices[0].Y - vertices[3].Y) / 2), 0.0);
                            textBlock.AppendText(soilDescription.TrimStart(' '));
                            textBlock.SetUserOrigin(textLocation);
                        }

                        dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftMiddle);
                        Session.Instance.GetActiveDgnModel().SaveModelSettings();

                        TextElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextElement;
                        SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                        boreHoleElements.Add(textElement);
                    }
                }
                else
                {
                    // Roadway descriptions are centred inside the box both horizontally and
                    // vertically.
                    if (!string.IsNullOrEmpty(stratumData.SoilDescription))
                    {
                        dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.CenterMiddle);
                        Session.Instance.GetActiveDgnModel().SaveModelSettings();

                        TextBlock textBlockSoilDesc = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

                        DPoint3d textLocation = new DPoint3d(vertices[0].X + ((vertices[1].X - vertices[0].X) / 2), vertices[0].Y - ((vertices[0].Y - vertices[3].Y) / 2), 0.0);
                        textBlockSoilDesc.AppendText(stratumData.SoilDescription);
                        textBlockSoilDesc.SetUserOrigin(textLocation);

                        TextElement textElement = TextHandlerBase.CreateElement(null, textBlockSoilDesc) as TextElement;
                        SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                        boreHoleElements.Add(textElement);
                    }
                }

            }
            bottomPt = bottomPoint;
        }

        /// <summary>
        /// Adds each element's ID to the active model's named group with the given name, creating
        /// the group with default flags when none exists. Repeated calls with the same name
        /// therefore accumulate members. The group is then written to the file and returned.
        /// </summary>
        private static NamedGroup AddToNamedGroup(List<Element> elements, string groupName, string description)
        {
            DgnModel dgnModel = Session.Instance.GetActiveDgnModel();
            NamedGroupCollection namedGroups = new NamedGroupCollection(dgnModel);

            NamedGroup group = namedGroups.FindByName(groupName);

            if (group == null)
            {
                NamedGroupFlags flags = new NamedGroupFlags();
                group = new NamedGroup(groupName, description, flags, dgnModel);
            }

            NamedGroupMemberFlags memberFlags = new NamedGroupMemberFlags();

            foreach (Element element in elements)
                group.AddMember(element.ElementId, dgnModel, memberFlags);

            group.WriteToFile(true);
            return group;
        }

        /// <summary>
        /// Writes the footer below the column's bottom point: "GNE" only when the groundwater depth
        /// is NaN, the termination elevation, and the casing length.
        /// </summary>
        private static void DrawBoringFooterText(BoreHoleData boreHoleData, DPoint3d origin, CoreBoringSettings coreBoringSettings, string terminationDepth, double unitsPerMaster, List<Element> boreHoleElements)
        {
            DgnTextStyle dgnTextStyle = coreBoringSettings.textStyle;
            string keyIn = "textstyle active " + dgnTextStyle.Name;

            // Centre-top justification at the bottom centre of the last stratum makes the footer
            // hang below the column. The pairs of line breaks leave a blank row between its parts.
            dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.CenterTop);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock textBlock = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

            if (double.IsNaN(boreHoleData.headerFooterData.GroundWaterDepth))
            {
                textBlock.AppendLineBreak();
                textBlock.AppendLineBreak();
                textBlock.AppendText("GNE");
            }

            textBlock.AppendLineBreak();
            textBlock.AppendLineBreak();

            // The termination line contains its own CR-LF, which splits it over two rows, and "ft"
            // is appended directly to terminationDepth, as in "at Elev. 7ft".
            textBlock.AppendText("Boring Terminated \r\n at Elev. " + terminationDepth + "ft");

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.CasingLength.ToString()))
            {
                textBlock.AppendLineBreak();
                textBlock.AppendLineBreak();
                textBlock.AppendText("Casing Length " + boreHoleData.headerFooterData.CasingLength.ToString() + "ft");
            }

            origin.Y = origin.Y;
            textBlock.SetUserOrigin(origin);

            TextNodeElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextNodeElement;
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(textElement);
        }

        /// <summary>
        /// Writes the header as two text nodes side by side: labels right-justified and values
        /// left-justified, 2 master units either side of the column centre. It also draws a short
        /// line from the boring top up toward them. Each value line uses the same condition as its
        /// label, so the rows stay aligned.
        /// </summary>
        private static void DrawBoringHeaderText(BoreHoleData boreHoleData, DPoint3d origin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            DPoint3d rightJustifyOrigin = new DPoint3d(origin.X + coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, origin.Y, origin.Z);
            // Roadway columns are half width, so their centre is a quarter of BoreHoleWidth from
            // the origin.
            if (!coreBoringSettings.structuralReport) rightJustifyOrigin = new DPoint3d(origin.X + (coreBoringSettings.BoreHoleWidth / 2) / 2 * unitsPerMaster, origin.Y, origin.Z);

            // The header Y is a fixed MajorTickLength above Y 0 rather than an offset from the
            // boring top. The headers of all borings on a sheet therefore share one baseline above
            // the sheet's top elevation.
            DPoint3d leftPt = new DPoint3d(rightJustifyOrigin.X - 2 * unitsPerMaster, coreBoringSettings.MajorTickLength * unitsPerMaster, 0.0);
            DPoint3d rightPt = new DPoint3d(rightJustifyOrigin.X + 2 * unitsPerMaster, leftPt.Y, 0.0);

            DgnTextStyle dgnTextStyle = coreBoringSettings.textStyle;
            string keyIn = "textstyle active " + dgnTextStyle.Name;

            dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.RightBaseline);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock textBlockHeaders = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.BoringNumber))
            {
                textBlockHeaders.AppendText("BOR #");
                textBlockHeaders.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Station))
            {
                textBlockHeaders.AppendText("STA.");
                textBlockHeaders.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Offset))
            {
                textBlockHeaders.AppendText("OFF.");
                textBlockHeaders.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Elevation.ToString()))
            {
                textBlockHeaders.AppendText("ELEV.");
                textBlockHeaders.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Date))
            {
                textBlockHeaders.AppendText("DATE");
                textBlockHeaders.AppendLineBreak();
            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Driller))
            {
                textBlockHeaders.AppendText("DRILLER");
                textBlockHeaders.AppendLineBreak();
            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Hammer))
            {
                textBlockHeaders.AppendText("HAMMER");
                textBlockHeaders.AppendLineBreak();
            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Rig))
            {
                textBlockHeaders.AppendText("RIG");
                textBlockHeaders.AppendLineBreak();
            }

            // Custom label names come last. counter starts at 1 so that no break follows the final
            // label; for example, three labels get breaks only after the first and second.
            int lineWrap = boreHoleData.headerFooterData.CustomLabelList.Count;
            int counter = 1;

            foreach (CustomLabelData customLabelData in boreHoleData.headerFooterData.CustomLabelList)
            {
                textBlockHeaders.AppendText(customLabelData.Label);
                if (counter < lineWrap) textBlockHeaders.AppendLineBreak();
                counter++;
            }

            textBlockHeaders.SetUserOrigin(leftPt);
            TextNodeElement textElementHeaders = TextHandlerBase.CreateElement(null, textBlockHeaders) as TextNodeElement;
            SetElementProperties(textElementHeaders, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(textElementHeaders);


            dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftBaseline);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock textBlockValues = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());


            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.BoringNumber))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.BoringNumber);
                textBlockValues.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Station))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Station);
                textBlockValues.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Offset))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Offset);
                textBlockValues.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Elevation.ToString()))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Elevation.ToString() + "'");
                textBlockValues.AppendLineBreak();
            }
            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Date.ToString()))
            {
                // Only the text before the first space is printed, so a date followed by a time
                // shows just the date.
                string[] dateOnly = boreHoleData.headerFooterData.Date.Split(' ');

                if (dateOnly.Length != 0)
                {
                    textBlockValues.AppendText(dateOnly[0]);
                }

                else
                {
                    textBlockValues.AppendText(boreHoleData.headerFooterData.Date);
                }
                textBlockValues.AppendLineBreak();

            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Driller))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Driller);
                textBlockValues.AppendLineBreak();
            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Hammer))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Hammer);
                textBlockValues.AppendLineBreak();
            }

            if (!string.IsNullOrWhiteSpace(boreHoleData.headerFooterData.Rig))
            {
                textBlockValues.AppendText(boreHoleData.headerFooterData.Rig);
                textBlockValues.AppendLineBreak();
            }

            counter = 0;
            foreach (CustomLabelData customLabelData in boreHoleData.headerFooterData.CustomLabelList)
            {
                textBlockValues.AppendText(customLabelData.Value);
                if (counter < lineWrap) textBlockValues.AppendLineBreak();
                counter++;
            }

            textBlockValues.SetUserOrigin(rightPt);
            TextNodeElement textElementValues = TextHandlerBase.CreateElement(null, textBlockValues) as TextNodeElement;
            SetElementProperties(textElementValues, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(textElementValues);

            // The connector runs from the centre of the column top up to a third of a major tick
            // below the header baseline. Example: MajorTickLength 3 and UorPerMaster 1000 put the
            // header at Y 3000 and the line's end at 2000.
            DPoint3d topJustifyOrigin = rightJustifyOrigin;
            DPoint3d topJustifyEnd = new DPoint3d(rightJustifyOrigin.X, leftPt.Y - coreBoringSettings.MajorTickLength / 3 * unitsPerMaster, 0.0);
            DSegment3d topJustifyline = new DSegment3d(topJustifyOrigin, topJustifyEnd);
            LineElement topJustifyElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, topJustifyline);
            SetElementProperties(topJustifyElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(topJustifyElement);
        }

        /// <summary>
        /// Places up to three water cells, one for each of the 0-hour, 24-hour and seasonal-high
        /// depths that is not NaN. Each cell sits at its depth below the boring top. It is
        /// BoreHoleWidth master units left of the origin in structural reports, or half that in
        /// roadway reports.
        /// </summary>
        private static void PlaceWaterLevelCells(BoreHoleData boreHoleData, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            if (!double.IsNaN(boreHoleData.headerFooterData.GroundWaterDepth))
            {
                double elevationChange = boreHoleData.headerFooterData.GroundWaterDepth;
                DPoint3d cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth * unitsPerMaster),
                                                            currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                if (!coreBoringSettings.structuralReport) cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth / 2) * unitsPerMaster,
                                                                     currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                PlaceWaterCells("0hr-WaterElev", coreBoringSettings.cellLibraryName, cellOrigin, boreHoleElements);
            }

            if (!double.IsNaN(boreHoleData.headerFooterData.TwentyFourWaterDepth))
            {
                double elevationChange = boreHoleData.headerFooterData.TwentyFourWaterDepth;
                DPoint3d cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth * unitsPerMaster),
                                                             currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                if (!coreBoringSettings.structuralReport) cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth / 2) * unitsPerMaster,
                                                             currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                PlaceWaterCells("24hr-WaterElev", coreBoringSettings.cellLibraryName, cellOrigin, boreHoleElements);
            }

            if (!double.IsNaN(boreHoleData.headerFooterData.SeasonHiWaterDepth))
            {
                double elevationChange = boreHoleData.headerFooterData.SeasonHiWaterDepth;
                DPoint3d cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth * unitsPerMaster),
                                                            currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                if (!coreBoringSettings.structuralReport) cellOrigin = new DPoint3d(currentBoreHoleOrigin.X - (coreBoringSettings.BoreHoleWidth / 2) * unitsPerMaster,
                                                           currentBoreHoleOrigin.Y - (elevationChange * (coreBoringSettings.yScaleExaggeration / 100)) * unitsPerMaster, 0.0);

                PlaceWaterCells("WaterElev", coreBoringSettings.cellLibraryName, cellOrigin, boreHoleElements);
            }
        }

        /// <summary>
        /// Maps a soil pattern name to a pattern cell name, comparing in lower case. Muck and peat
        /// share "Pat-Muck", "debristrash" maps to "Pat-Debris", and a cavity or empty name gives
        /// an empty string. Anything else becomes "Pat-" plus the name as given, so "Sand" gives
        /// "Pat-Sand". patternBore is true only when a non-empty name is returned.
        /// </summary>
        private static string GetPatternCellName(string soilType, out bool patternBore)
        {
            patternBore = false;
            switch (soilType.ToLower())
            {
                case "none (cavity)":
                    return string.Empty;
                case "muck":
                    patternBore = true;
                    return "Pat-Muck";
                case "peat":
                    patternBore = true;
                    return "Pat-Muck";
                case "debristrash":
                    patternBore = true;
                    return "Pat-Debris";
                case "":
                    patternBore = false;
                    return string.Empty;
                default:
                    patternBore = true;
                    return "Pat-" + soilType;
            }
        }

        /// <summary>
        /// Draws a vertical elevation scale at startPoint directly into the model. It has a spine,
        /// a rotated "ELEVATION (FEET)" title, major ticks with elevation labels every 5 feet, and
        /// minor ticks every foot. scaleSide flips the direction of the ticks, labels and title.
        /// </summary>
        private static void DrawScale(DPoint3d startPoint, double scaleLength, CoreBoringSettings coreBoringSettings, double maxElevation, Side scaleSide)
        {
            // Left = 1, Right = -1
            int iScaleSide = (int)scaleSide;

            double space = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            double majorTickLength = coreBoringSettings.MajorTickLength * space;
            double minorTicklength = coreBoringSettings.MinorTickLength * space;

            // scaleLength arrives in true feet and is exaggerated here to give the drawn length.
            // The tick counts below divide the exaggeration back out.
            scaleLength = scaleLength * (coreBoringSettings.yScaleExaggeration / 100);
            DPoint3d endPoint = new DPoint3d(startPoint.X, startPoint.Y - scaleLength * space, 0.0);

            DSegment3d scaleLine = new DSegment3d(startPoint, endPoint);
            LineElement scaleElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, scaleLine);
            SetElementProperties(scaleElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            // Scale elements go straight into the model at the given point. Unlike the boring
            // elements, they are not shifted afterwards.
            scaleElement.AddToModel();

            DgnTextStyle dgnTextStyle = coreBoringSettings.textStyle;
            string keyIn = "textstyle active " + dgnTextStyle.Name;
            Session.Instance.Keyin(keyIn);

            // The title sits two major ticks outside the spine at its mid-height, turned a
            // quarter-turn. The right-side matrix turns it the opposite way and mirrors its offset
            // to the right.
            DPoint3d alignPoint = new DPoint3d(startPoint.X - coreBoringSettings.MajorTickLength * 2 * space, startPoint.Y - ((startPoint.Y - endPoint.Y) / 2), 0.0);
            DMatrix3d orientation = new DMatrix3d(0, -1, 0, 1, 0, 0, 0, 0, 1);

            dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.CenterBaseline);

            if (iScaleSide == -1)
            {
                orientation = new DMatrix3d(0, 1, 0, -1, 0, 0, 0, 0, 1);
                alignPoint = new DPoint3d(startPoint.X + coreBoringSettings.MajorTickLength * 2 * space, startPoint.Y - ((startPoint.Y - endPoint.Y) / 2), 0.0);
            }

            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock textBlock = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

            textBlock.AppendText("ELEVATION (FEET)");
            textBlock.SetUserOrigin(alignPoint);
            textBlock.SetOrientation(orientation);


            TextElement textElement = TextHandlerBase.CreateElement(null, textBlock) as TextElement;
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            textElement.AddToModel();

            // The number of major marks is the ceiling of the true length divided by 5, plus the 0
            // mark. Example: a sheet extent of 10 to 50 gives 40 / 5 = 8, so 9 ticks labelled 50,
            // 45, … 10.
            int roundScaleLength = (int)Math.Ceiling(scaleLength / (coreBoringSettings.yScaleExaggeration / 100) / 5);

            for (int currentMajorMark = 0; currentMajorMark <= roundScaleLength; currentMajorMark++)
            {
                DPoint3d majorTickStartPoint = new DPoint3d(startPoint.X, startPoint.Y - ((currentMajorMark * 5) * space) * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
                // Ticks point inward. The +iScaleSide factor sends them right on the left scale
                // and left on the right scale.
                DPoint3d majorTickEndPoint = new DPoint3d(majorTickStartPoint.X + iScaleSide * majorTickLength, majorTickStartPoint.Y, 0.0);

                DSegment3d scaleMajorTickLine = new DSegment3d(majorTickStartPoint, majorTickEndPoint);
                // The spine element is passed as the template, so each tick is created from it.
                LineElement scaleMajorTick = new LineElement(Session.Instance.GetActiveDgnModel(), scaleElement, scaleMajorTickLine);
                scaleMajorTick.AddToModel();

                if (iScaleSide != -1)
                {
                    dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.RightMiddle);
                }
                else
                {
                    dgnTextStyle.SetProperty(TextStyleProperty.HJust, (uint)TextElementJustification.LeftMiddle);
                }
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock textBlockNumbers = new TextBlock(dgnTextStyle, Session.Instance.GetActiveDgnModel());

                string texString = (maxElevation - (currentMajorMark * 5)).ToString();
                textBlockNumbers.AppendText(texString);

                // Labels sit half a minor tick outside the spine: right-justified on the left
                // scale and left-justified on the right one.
                textBlockNumbers.SetUserOrigin(new DPoint3d(majorTickStartPoint.X - (iScaleSide * (minorTicklength / 2)), majorTickEndPoint.Y, 0.0));

                TextElement textElementNumbers = TextHandlerBase.CreateElement(null, textBlockNumbers) as TextElement;
                SetElementProperties(textElementNumbers, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                textElementNumbers.AddToModel();
            }

            // There is one minor mark per whole foot, truncated, plus the 0 mark; 40 feet gives 41
            // ticks.
            int roundMinorMarks = (int)(scaleLength / (coreBoringSettings.yScaleExaggeration / 100));

            for (int currentMinorMarks = 0; currentMinorMarks <= roundMinorMarks; currentMinorMarks++)
            {
                DPoint3d minorMarkStartPoint = new DPoint3d(startPoint.X, startPoint.Y - ((currentMinorMarks) * space) * (coreBoringSettings.yScaleExaggeration / 100), 0.0);
                DPoint3d minorMarkEndPoint = new DPoint3d(minorMarkStartPoint.X + iScaleSide * minorTicklength, minorMarkStartPoint.Y, 0.0);

                DSegment3d scaleMinorMarkline = new DSegment3d(minorMarkStartPoint, minorMarkEndPoint);
                LineElement scaleMinorTick = new LineElement(Session.Instance.GetActiveDgnModel(), scaleElement, scaleMinorMarkline);

                scaleMinorTick.AddToModel();
            }
        }

        /// <summary>
        /// Returns the lowest bottom elevation and the highest top elevation over the given
        /// borings, rounded to multiples of 5 that never fall inside the data's range. A boring's
        /// bottom is its elevation minus its last stratum depth, so each boring needs at least one
        /// stratum.
        /// </summary>
        private static DoubleMinMax GetSheetElevationExtents(int startBore, int endBore, BoreHoleData[] boreHoleDataArray)
        {
            double highElevation = -999999;
            double lowElevation = 999999;

            // endBore is inclusive.
            for (int currentBoring = startBore; currentBoring <= endBore; currentBoring++)
            {
                if (boreHoleDataArray[currentBoring].headerFooterData.Elevation > highElevation)
                    highElevation = boreHoleDataArray[currentBoring].headerFooterData.Elevation;

                int endDepthIndex = boreHoleDataArray[currentBoring].stratumDataList.Count() - 1;

                if (boreHoleDataArray[currentBoring].headerFooterData.Elevation - boreHoleDataArray[currentBoring].stratumDataList[endDepthIndex].Depth < lowElevation)
                {
                    lowElevation = boreHoleDataArray[currentBoring].headerFooterData.Elevation - boreHoleDataArray[currentBoring].stratumDataList[endDepthIndex].Depth;
                }
            }

            // Adding 2.5 before rounding to a multiple of 5 moves the top up: 47.3 gives 9.96 → 10
            // → 50. Math.Round rounds exact halves to the even integer, so a top of 40 gives 8.5 →
            // 8 → 40 while 45 gives 9.5 → 10 → 50. The low end subtracts 2.5 instead: 12.4 gives
            // 1.98 → 2 → 10.
            highElevation = (int)Math.Round((highElevation + 2.5) / 5) * 5;
            lowElevation = (int)Math.Round((lowElevation - 2.5) / 5) * 5;

            return new DoubleMinMax(lowElevation, highElevation);
        }

        /// <summary>
        /// Finds a text style by case-insensitive name, searching the active file first and then
        /// each text DgnLib in iteration order. It returns the first match, or null when no style
        /// has that name.
        /// </summary>
        public static DgnTextStyle GetTextStyleByName(string textStyleName)
        {
            DgnTextStyle returnTextStyle = null;

            DgnFile activeDgnFile = Session.Instance.GetActiveDgnFile();
            TextStyleCollection min = activeDgnFile.GetTextStyles();

            foreach (DgnTextStyle textStyle in min)
            {
                if (textStyle.Name.ToLower() == textStyleName.ToLower())
                {
                    returnTextStyle = textStyle;
                    break;
                }
            }

            if (returnTextStyle == null)
            {
                DgnLibIterator libIterator = new DgnLibIterator(DgnLibSelector.Text);

                foreach (DgnFile dgnLibraryFile in libIterator)
                {
                    StatusInt loadStatus = StatusInt.Error;
                    // Each library file is loaded before its styles are enumerated.
                    dgnLibraryFile.LoadDgnFile(out loadStatus);

                    TextStyleCollection textStyleCollection = dgnLibraryFile.GetTextStyles();
                    string fileName = dgnLibraryFile.GetFileName();

                    foreach (DgnTextStyle textStyle in textStyleCollection)
                    {

                        if (textStyle.Name.ToLower() == textStyleName.ToLower())
                        {
                            return textStyle;
                        }
                    }
                }
            }
            return returnTextStyle;
        }

        /// <summary>
        /// Uses the same lookup order as GetTextStyleByName, but over dimension styles in the
        /// active file and in the dimension DgnLibs.
        /// </summary>
        public static DimensionStyle GetDimensionStyleByName(string dimensionStyleName)
        {
            DimensionStyle returnDimensionStyle = null;

            DgnFile activeDgnFile = Session.Instance.GetActiveDgnFile();
            DimensionStyleCollection styleCollection = activeDgnFile.GetDimensionStyles();

            foreach (DimensionStyle dimStyle in styleCollection)
            {
                if (dimStyle.Name.ToLower() == dimensionStyleName.ToLower())
                {
                    returnDimensionStyle = dimStyle;
                    break;
                }
            }

            if (returnDimensionStyle == null)
            {
                DgnLibIterator libIterator = new DgnLibIterator(DgnLibSelector.Dimension);

                foreach (DgnFile dgnLibraryFile in libIterator)
                {
                    StatusInt loadStatus = StatusInt.Error;
                    dgnLibraryFile.LoadDgnFile(out loadStatus);

                    DimensionStyleCollection dimStyleCollection = dgnLibraryFile.GetDimensionStyles();
                    string fileName = dgnLibraryFile.GetFileName();

                    foreach (DimensionStyle dimStyle in dimStyleCollection)
                    {

                        if (dimStyle.Name.ToLower() == dimensionStyleName.ToLower())
                        {
                            return dimStyle;
                        }
                    }
                }
            }
            return returnDimensionStyle;
        }

        /// <summary>
        /// Applies level, color and weight through an ElementPropertiesSetter; every call in this
        /// class happens before the element is added to a model. The level is looked up by name in
        /// the active file's level cache, and the line style is set to the by-level value.
        /// </summary>
        private static void SetElementProperties(DisplayableElement element, string levelName, uint color, uint weight, string lineStyleName)
        {
            ElementPropertiesSetter setter = new ElementPropertiesSetter();

            FileLevelCache levelCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            LevelHandle levelHandle = levelCache.GetLevelByName(levelName, true);

            setter.SetLevel(levelHandle.LevelId);
            setter.SetColor(color);
            setter.SetWeight(weight);

            setter.SetLinestyle((int)SymbologyValue.StyleByLevel, null);

            LsSystemMap lineSystemMap = LsSystemMap.GetSystemMap();
            LsMapEntriesCollection systemStyleEntries = lineSystemMap.GetLsMapEntries();

            setter.Apply(element);
        }

        /// <summary>
        /// DrawScale uses these values as a direction multiplier, so changing them changes which
        /// way ticks and labels point.
        /// </summary>
        public enum Side
        {
            Left = 1,
            Right = -1
        }
    }
}
