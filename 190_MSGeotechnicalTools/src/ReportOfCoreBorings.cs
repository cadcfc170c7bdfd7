/*
 * Turns bore-hole records from an XML file into core-boring drawings. CreateReport gathers dialog
 * options into a CoreBoringSettings. DrawBorings splits the holes into groups, creating and
 * activating one drawing model per group, and DrawSheet lays each group out. DrawSingleBoreHole's
 * helpers append one hole's elements to an in-memory list, and it measures that list's X range;
 * DrawSheet then shifts each hole right by the widths before it and only then adds the elements to
 * the model. Helpers edit the one text style held in the settings, so spacing or slant set by one
 * call carries into the next. Dialog values persist between runs through Settings.Default.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using PELTELIN.CADD.Common.Xml;
using MSGeotechnicalTools.Forms;
using MSGeotechnicalTools.Properties;
using Settings = MSGeotechnicalTools.Properties.Settings;

namespace MSGeotechnicalTools
{
    /// <summary>
    /// Holds no fields of its own; state flows through arguments, Settings.Default and the active
    /// session. Distances in feet become model units by multiplying by the active model's
    /// UorPerMaster, and horizontal sizes are often also multiplied by its annotation scale factor.
    /// </summary>
    public static class ReportOfCoreBorings
    {
        /// <summary>
        /// Sign multiplier used by DrawScale, which casts the value to int and multiplies tick
        /// lengths by it. Left (1) draws ticks toward +X with labels just left of the axis, and
        /// Right (-1) mirrors both. DrawScale also picks the title rotation and line spacing by
        /// testing for -1.
        /// </summary>
        public enum Side
        {
            Left = 1,
            Right = -1,
        }

        #region Main Public Methods

        /// <summary>
        /// Runs the whole report. It fills and shows the dialog, then, only on OK, reads the
        /// bore-hole file, builds the settings, draws every sheet and saves the dialog values.
        /// Errors while reading or drawing are shown in a message box. Anything thrown while
        /// preparing the dialog is caught by the outer handler, and the method simply returns.
        /// </summary>
        public static void CreateReport()
        {
            try
            {
                FormReportOfCoreBorings reportOfCoreBorings = new FormReportOfCoreBorings();
                List<string> patternList = new List<string>();

                // The sheet list comes from one settings string; see BuildSheetList for its
                // format. A malformed entry throws here, before the dialog opens, and lands in the
                // outer catch.
                List<PELTELINSheetSizes> sheetSizes = BuildSheetList(Settings.Default.SheetSizes);

                BindingSource sheetBindingSource = new BindingSource();
                sheetBindingSource.DataSource = sheetSizes;
                // The combo box is bound straight to the list, with Label as its display text, so
                // SelectedItem is later cast back to PELTELINSheetSizes to read Height and Length.
                reportOfCoreBorings.comboBoxSheetSize.DataSource = sheetBindingSource.DataSource;
                reportOfCoreBorings.comboBoxSheetSize.DisplayMember = "Label";

                // The scale list has to be filled before LoadUserDialogSettings runs, because that
                // method picks the saved scale by its display name among these items.
                BuildScaleList(reportOfCoreBorings.comboBoxScaleList);

                LoadUserDialogSettings(reportOfCoreBorings);

                // Cancel or closing the dialog skips everything below, so no file is read and no
                // settings are saved.
                if (reportOfCoreBorings.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        // Reading happens only after OK. An IOException from here, such as a file
                        // held open by another program, goes to the first catch below; other
                        // errors go to the second.
                        BoreHolesXMLData boreHolesXmlData = BoreHolesXMLData.DeserializeBoreHolesXMLFile(reportOfCoreBorings.textBoxFilename.Text);

                        List<BoreHole> boreHoles = boreHolesXmlData.BoreHoles;

                        CoreBoringSettings coreBoringSettings = new CoreBoringSettings();
                        // TryParse writes 0 into the field when the text is not a number, so blank
                        // or non-numeric entries for borings per sheet, exaggeration and pattern
                        // density all become 0.
                        Int32.TryParse(reportOfCoreBorings.textBoxNumberOfBorings.Text, out coreBoringSettings.numberOfBoringsPerSheet);
                        // The vertical exaggeration is a percentage. Drawing code multiplies
                        // depths by yScaleExaggeration / 100, so 100 draws depths at true scale
                        // and 200 draws a 10 ft layer 20 master units tall.
                        Double.TryParse(reportOfCoreBorings.textBoxYScale.Text, out coreBoringSettings.yScaleExaggeration);
                        // Pattern density multiplies the annotation scale when soil patterns are
                        // applied: with scale 30 and density 0.5 the pattern scale is 15.
                        Double.TryParse(reportOfCoreBorings.textBoxPatternAdjust.Text, out coreBoringSettings.adjustPatternDensity);
                        coreBoringSettings.suppressLabTestLabels = reportOfCoreBorings.checkBoxSuppressLabLabels.Checked;
                        coreBoringSettings.reduceLatTestTextSize = reportOfCoreBorings.checkBoxReduceLabTextSize.Checked;
                        coreBoringSettings.boringDataInputFilename = reportOfCoreBorings.textBoxFilename.Text;
                        coreBoringSettings.structuralReport = reportOfCoreBorings.radioButtonStructures.Checked;
                        // Because the scale combo uses Value as its ValueMember, SelectedValue is
                        // the Prescale copied from the chosen ScaleDefinition, cast here to
                        // double.
                        coreBoringSettings.annotationScale = (double)reportOfCoreBorings.comboBoxScaleList.SelectedValue;

                        // Height and Length come from the first and second numbers of the sheet
                        // entry, as parsed in BuildSheetList.
                        PELTELINSheetSizes sheetSize = (PELTELINSheetSizes)reportOfCoreBorings.comboBoxSheetSize.SelectedItem;
                        coreBoringSettings.sheetHeight = sheetSize.Height;
                        coreBoringSettings.sheetLength = sheetSize.Length;

                        // Sets the annotation scale of the model that is active before drawing.
                        // DrawBorings repeats the same key-in on each sheet model it creates,
                        // because the setting belongs to a model.
                        string keyIn = "model set annotationscale " + coreBoringSettings.annotationScale.ToString();
                        Session.Instance.Keyin(keyIn);

                        var txtStyle = Bentley.MstnPlatformNET.Settings.TextStyleName;

                        // All geometry for all sheets is created inside this call, which ends by
                        // showing a completion message.
                        DrawBorings(boreHoles, coreBoringSettings);

                        // Saving comes after drawing, so a run that throws leaves the previously
                        // saved dialog values unchanged.
                        SaveUserDialogSettings(reportOfCoreBorings);
                    }
                    catch (System.IO.IOException ioe)
                    {
                        MessageBox.Show("Error: \r\n" + reportOfCoreBorings.textBoxFilename.Text + "is open in another application", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Error: \r\n" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            catch (Exception)
            {
                // we don't actually do anything here, presumably the user canceled, so we just exit the routine and return to micro.
            }
        }

        #endregion Main Public Methods

        #region Supporting Public Methods

        /// <summary>
        /// 	Loads the saved user settings into the dialog.
        /// </summary>
        /// <param name="coreBoringDialog"> The core boring dialog. </param>
        public static void LoadUserDialogSettings(FormReportOfCoreBorings coreBoringDialog)
        {
            // The report kind is stored as one flag. Both radio buttons are set explicitly, so
            // exactly one ends up checked whichever way the flag reads.
            if (Settings.Default.StructuralReport)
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
                // Scales are saved by their display text (see SaveUserDialogSettings), so the
                // saved entry is found by an exact name match.
                coreBoringDialog.comboBoxScaleList.SelectedIndex = coreBoringDialog.comboBoxScaleList.FindStringExact(Settings.Default.Scale);
            }
            catch
            {
            } // not worried about this, just use whatever item is selected in the combobox list

            // The numeric fields are stored and restored as raw text; they are parsed only in
            // CreateReport after OK.
            coreBoringDialog.textBoxNumberOfBorings.Text = Settings.Default.BorePerSheet;
            coreBoringDialog.textBoxYScale.Text = Settings.Default.VerticalExaggeration;
            coreBoringDialog.textBoxPatternAdjust.Text = Settings.Default.PatternDensity;
            coreBoringDialog.checkBoxSuppressLabLabels.Checked = Settings.Default.SuppressLabTest;
            coreBoringDialog.checkBoxReduceLabTextSize.Checked = Settings.Default.ReduceLabText;
        }

        /// <summary>
        /// Writes the dialog state back to Settings.Default and saves it, mirroring
        /// LoadUserDialogSettings field for field, so the next run reopens with the same choices.
        /// </summary>
        public static void SaveUserDialogSettings(FormReportOfCoreBorings coreBoringDialog)
        {
            if (coreBoringDialog.radioButtonStructures.Checked)
            {
                Settings.Default.StructuralReport = true;
            }
            else
            {
                Settings.Default.StructuralReport = false;
            }

            try
            {
                // The display text, not the numeric value, is saved, because
                // LoadUserDialogSettings looks the scale up with FindStringExact.
                Settings.Default.Scale = coreBoringDialog.comboBoxScaleList.Text;
            }
            catch
            {
            }

            Settings.Default.BorePerSheet = coreBoringDialog.textBoxNumberOfBorings.Text;
            Settings.Default.VerticalExaggeration = coreBoringDialog.textBoxYScale.Text;
            Settings.Default.PatternDensity = coreBoringDialog.textBoxPatternAdjust.Text;
            Settings.Default.SuppressLabTest = coreBoringDialog.checkBoxSuppressLabLabels.Checked;
            Settings.Default.ReduceLabText = coreBoringDialog.checkBoxReduceLabTextSize.Checked;
            Settings.Default.Save();
        }

        /// <summary>
        /// 	Populates the combobox with all sorted scales.
        /// </summary>
        /// <param name="scaleComboBox"> The combo box. </param>
        private static void BuildScaleList(System.Windows.Forms.ComboBox scaleComboBox)
        {
            // Copies every scale definition that the platform's ScaleCollection yields into Scale
            // objects, so the combo box can show Name and return Value.
            List<Scale> scales = new List<Scale>();
            ScaleIteratorOptions options = new ScaleIteratorOptions();
            ScaleCollection coll = new ScaleCollection(options);

            foreach (ScaleDefinition scale in coll)
            {
                Scale newScale = new Scale();
                newScale.Name = scale.Name;
                // Prescale becomes the value passed to the annotation-scale key-ins and used to
                // scale soil patterns.
                newScale.Value = scale.Prescale;
                scales.Add(newScale);
            }

            scaleComboBox.DataSource = scales;
            scaleComboBox.DisplayMember = "Name";
            scaleComboBox.ValueMember = "Value";
            // A default is chosen here by exact display name. LoadUserDialogSettings runs
            // afterwards and replaces it with the saved scale when that name is found.
            scaleComboBox.SelectedIndex = scaleComboBox.FindStringExact("1\"=30'");
        }

        /// <summary>
        /// Parses entries separated by '|', each written as label;HxL. For "A;22x34|B;11x17" it
        /// returns two items: A with Height 22 and Length 34, and B with Height 11 and Length 17.
        /// </summary>
        public static List<PELTELINSheetSizes> BuildSheetList(string sheets)
        {
            List<PELTELINSheetSizes> sheetsList = new List<PELTELINSheetSizes>();
            string[] sheetsArray = sheets.Split('|');
            List<string> sheetStringsList = sheetsArray.ToList();
            foreach (string sheetStr in sheetStringsList)
            {
                PELTELINSheetSizes peltelinSheet = new PELTELINSheetSizes();
                // An entry lacking ';' or 'x' makes an index access below throw, which ends the
                // whole parse.
                string[] sheetArray = sheetStr.Split(';');
                string label = sheetArray[0];

                string[] sheets1 = sheetArray[1].Split('x');
                double size1 = 0.0;
                double size2 = 0.0;

                // The first number becomes the height and the second the length; a part that is
                // not a number leaves 0.
                Double.TryParse(sheets1[0], out size2);
                Double.TryParse(sheets1[1], out size1);

                peltelinSheet.Label = label;
                peltelinSheet.Height = size2;
                peltelinSheet.Length = size1;

                sheetsList.Add(peltelinSheet);
            }

            return sheetsList;
        }

        #endregion Supporting Public Methods

        #region Supporting Private Methods

        /// <summary>
        /// 	Draws the borings.
        /// </summary>
        /// <param name="boreHoles"> </param>
        /// <param name="coreBoringSettings"> The core boring settings. </param>
        private static void DrawBorings(List<BoreHole> boreHoles, CoreBoringSettings coreBoringSettings)
        {
            // Creates one drawing model per sheet and hands each sheet a contiguous index range of
            // bore holes, in file order. The array gives DrawSheet indexed access to the holes.
            BoreHole[] boreHoleDataArray = boreHoles.ToArray();

            // The sheet count is the ceiling of holes divided by holes per sheet: 7 holes at 3 per
            // sheet gives 2.33, rounded up to 3 sheets.
            double numberOfSheets = boreHoles.Count / (double)coreBoringSettings.numberOfBoringsPerSheet;
            double roundedValue = Math.Ceiling(numberOfSheets);

            // With no bore holes the division gives 0, which is raised here to one sheet so that
            // at least one model is created.
            if (roundedValue < 1.0)
            {
                roundedValue = 1.0;
            }

            int startBore = 0;
            int endBore = 0;
            double currentSheetRight = 0.0;

            // Runs roundedValue times, with i going from 0 to roundedValue - 1.
            for (int i = 0; i <= roundedValue - 1; i++)
            {
                //start a new drawing
                string drList = "BoreHoleSheet" + (i + 1).ToString();
                // Each sheet gets a drawing model named BoreHoleSheet1, BoreHoleSheet2 and so on,
                // created and then made active. The order matters, because every element built
                // afterwards goes into the active model and reads that model's annotation scale
                // and UorPerMaster.
                Session.Instance.Keyin("model create drawing " + drList);
                Session.Instance.Keyin("model active " + drList);
                // The annotation scale is applied to the newly active model before any geometry is
                // built, since DrawSheet and its helpers read AnnotationScaleFactor from the
                // active model.
                string kiCmd = "model set annotationscale " + coreBoringSettings.annotationScale.ToString();
                Session.Instance.Keyin(kiCmd);
                Session.Instance.Keyin("annotationscale change " + coreBoringSettings.annotationScale.ToString());

                // Continuing the 7-hole, 3-per-sheet example: sheet 0 gets indices 0 to 2, sheet 1
                // gets 3 to 5, and sheet 2 gets 6 to 8 before the clamp below.
                startBore = i * coreBoringSettings.numberOfBoringsPerSheet;

                endBore = startBore + (coreBoringSettings.numberOfBoringsPerSheet - 1);

                // Clamps the final sheet to the last index, so sheet 2 in the example draws only
                // index 6.
                if (endBore > boreHoles.Count - 1)
                {
                    endBore = boreHoles.Count - 1;
                }

                // currentSheetRight is passed by reference, and DrawSheet writes its final layout
                // width back into it.
                DrawSheet(startBore, endBore, i, boreHoleDataArray, coreBoringSettings, ref currentSheetRight);
            }
            MessageBox.Show("Drawing Complete");
        }

        /// <summary>
        /// Draws each bore per sheet
        /// </summary>
        /// <param name="firstBoringNumber"></param>
        /// <param name="lastBoringNumber"></param>
        /// <param name="currentSheet"></param>
        /// <param name="boreHoleDataArray"></param>
        /// <param name="coreBoringSettings"></param>
        /// <param name="sheetRight"></param>
        private static void DrawSheet(int firstBoringNumber, int lastBoringNumber, int currentSheet, BoreHole[] boreHoleDataArray, CoreBoringSettings coreBoringSettings, ref double sheetRight)
        {
            // Read once for the sheet; it scales horizontal offsets and the gaps between holes.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            try
            {
                // The COM active text style is set to the style held in the settings before any
                // text is built on this sheet.
                Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(coreBoringSettings.textStyle.Name);
            }
            catch
            {
                Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(coreBoringSettings.textStyle.Name);
            }

            // Top and bottom elevations of this sheet's holes, snapped to multiples of 5 (see
            // GetSheetElevationExtents). Every hole on the sheet hangs from the same Max, so equal
            // elevations line up across the sheet.
            DoubleMinMax minMaxElevation = GetSheetElevationExtents(firstBoringNumber, lastBoringNumber, boreHoleDataArray);

            double sheetLeft = sheetRight;
            // Layout restarts at X 0 on each sheet, since every sheet has its own model; the value
            // passed in through sheetRight does not carry over.
            sheetLeft = 0.0;
            double currentElevationTop = 0.0;

            double unitsPerMaster = minMaxElevation.Max - minMaxElevation.Min;
            double txtHeight = 0.0065;
            coreBoringSettings.textStyle.GetProperty(TextStyleProperty.Height, out txtHeight);
            double txtWidthScaler = 0.5;
            coreBoringSettings.textStyle.GetProperty(TextStyleProperty.WidthScaleFactor, out txtWidthScaler);

            DPoint3d scaleOrigin = new DPoint3d(0, 0);
            DPoint3d currentBoreHoleOrigin = new DPoint3d(Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster * 20, 0, 0);
            DPoint3d currentBoreHolePointRight = new DPoint3d(0, 0);
            DPoint3d textPoint = new DPoint3d(0, 0);

            double UORperMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            List<BoreHoleElementContainer> elementList = new List<BoreHoleElementContainer>();
            List<string> patternList = new List<string>();

            // First pass: builds each hole's elements without adding them to the model.
            // currentBoreHolePointRight stays at its starting X here, so every hole is built at
            // the same origin, and the second pass spreads them apart.
            for (int currentBore = firstBoringNumber; currentBore <= lastBoringNumber; currentBore++)
            {
                // Each hole's build origin sits one major tick, annotation-scaled, to the right of
                // that fixed X.
                currentBoreHoleOrigin = new DPoint3d(currentBoreHolePointRight.X + (coreBoringSettings.MajorTickLength) * UORperMaster * currentAnnoScale, 0, 0);
                BoreHoleElementContainer boreHoleContainer = DrawSingleBoreHole(currentBoreHoleOrigin, boreHoleDataArray[currentBore], coreBoringSettings, minMaxElevation);
                elementList.Add(boreHoleContainer);

                // Collects each distinct soil pattern name on the sheet, in first-seen order.
                foreach (Stratum strat in boreHoleDataArray[currentBore].Strata)
                {
                    if (!patternList.Contains(strat.SoilPattern))
                    {
                        patternList.Add(strat.SoilPattern);
                    }
                }
            }

            //loopy masterblaster to get the starting point the two sheet x offset
            for (int i = 0; i < elementList.Count; i++)
            {
                DTransform3d translation = DTransform3d.FromTranslation(sheetLeft + (coreBoringSettings.MajorTickLength / 2f) * UORperMaster * currentAnnoScale, 0, 0);
                TransformInfo transformInfo = new TransformInfo(translation);

                // The gap after a hole depends on the report type: BoreHoleWidth for structural
                // reports and MinorTickLength for roadway reports. The last hole has no neighbour,
                // so only its right limit and one BoreHoleWidth are added.
                if (i < elementList.Count - 1)
                {
                    if (coreBoringSettings.structuralReport)
                    {
                        sheetLeft += (elementList[i].RightLimit + System.Math.Abs(elementList[i + 1].LeftLimit) + coreBoringSettings.BoreHoleWidth * UORperMaster);
                    }
                    else
                    {
                        sheetLeft += (elementList[i].RightLimit + System.Math.Abs(elementList[i + 1].LeftLimit) + coreBoringSettings.MinorTickLength * UORperMaster);
                    }
                }
                else
                {
                    sheetLeft += (elementList[i].RightLimit + coreBoringSettings.BoreHoleWidth * UORperMaster);
                }

                // Elements enter the model only here, after being moved, so the limits measured in
                // DrawSingleBoreHole are relative to the common build origin.
                foreach (Element e in elementList[i].elementList)
                {
                    e.ApplyTransform(transformInfo);
                    e.AddToModel();
                }
                if (coreBoringSettings.structuralReport)
                {
                    foreach (NoteElement note in elementList[i].noteList)
                    {
                        note.leaderElement.ApplyTransform(transformInfo);
                        note.notCellHeaderElement.ApplyTransform(transformInfo);
                    }
                }
            }

            scaleOrigin.X = elementList[0].LeftLimit - coreBoringSettings.BoreHoleWidth / 2f * UORperMaster * currentAnnoScale;

            scaleOrigin.X = scaleOrigin.X + sheetLeft + (System.Math.Abs(elementList[elementList.Count - 1].LeftLimit)) + (coreBoringSettings.BoreHoleWidth * UORperMaster * currentAnnoScale);

            // Fits the view to the new sheet's content once all of its holes are added.
            Session.Instance.Keyin("fit view extended");

            // Hands back the total width used by this sheet's holes through the ref parameter.
            sheetRight = sheetLeft;
        }

        /// <summary>
        ///     Draws the legend cells if there are more than two pattern types.
        /// </summary>
        /// <param name="sheetPatternList"></param>
        /// <param name="scaleOrigin"></param>
        /// <param name="unitsPerMaster"></param>
        /// <param name="coreBoringSettings"></param>
        public static void DrawLegend(List<string> sheetPatternList, DPoint3d scaleOrigin, double unitsPerMaster, CoreBoringSettings coreBoringSettings)
        {
            // Draws a key of square boxes, 10 by 10 in unitsPerMaster units, stacked downward, one
            // per non-empty pattern name, each labelled with its name. Unlike the bore-hole
            // helpers, it adds its elements to the model directly. lastPointY tracks the top of
            // the next box.
            double lastPointY = scaleOrigin.Y;

            int legendCount = 0;
            foreach (string pattern in sheetPatternList)
            {
                if (String.IsNullOrEmpty(pattern))
                {
                    continue;
                }

                // Boxes sit 20 units right of scaleOrigin. With unitsPerMaster u, the first box
                // spans from scaleOrigin.Y down to Y - 10u, and the next one starts at Y - 15u,
                // leaving a 5u gap.
                DPoint3d startPoint = new DPoint3d(scaleOrigin.X + (20 * unitsPerMaster), lastPointY);
                DPoint3d topPoint = new DPoint3d(startPoint.X + (10 * unitsPerMaster), startPoint.Y);
                DPoint3d leftPoint = new DPoint3d(startPoint.X, startPoint.Y - (10 * unitsPerMaster));
                DPoint3d bottomPoint = new DPoint3d(topPoint.X, leftPoint.Y);

                // The corners are listed in order around the square's outline (start, top, bottom,
                // left), so the shape closes as a box and does not cross itself.
                DPoint3d[] shapePoints = {startPoint, topPoint, bottomPoint, leftPoint};
                lastPointY = leftPoint.Y - (5 * unitsPerMaster);
                ShapeElement shape = new ShapeElement(Session.Instance.GetActiveDgnModel(), null, shapePoints);

                SetElementProperties(shape, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                // Fill follows the same rules as DrawSoilBoxes: only structural reports get one,
                // asphalt is solid filled, and other names get a pattern cell when
                // GetPatternCellName reports one.
                if (coreBoringSettings.structuralReport)
                {
                    if (pattern.ToLower() != "asphalt")
                    {
                        bool patternBore;
                        string patternCell = ReportOfCoreBorings.GetPatternCellName(pattern, out patternBore);

                        if (patternBore)
                        {
                            PatternParams pParams = new PatternParams();
                            pParams.CellName = patternCell;
                            // Pattern scale is the annotation scale times the density adjustment
                            // from the dialog.
                            pParams.Scale = coreBoringSettings.annotationScale * coreBoringSettings.adjustPatternDensity;
                            shape.AddPattern(pParams, null, 0);
                        }
                    }
                    else
                    {
                        shape.AddSolidFill(SymbologyValue.ColorByLevel, true);
                    }
                }

                DgnTextStyle textStyle = coreBoringSettings.textStyle;
                string cmd = "textstyle active " + textStyle.Name;
                // The property is set on the shared style object from the settings, so the changed
                // line spacing remains for whatever text is built from it next.
                textStyle.SetProperty(TextStyleProperty.LineSpacing, 2u);

                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

                tb.AppendText(pattern);
                double txtHeight;
                textStyle.GetProperty(TextStyleProperty.Height, out txtHeight);

                // The label origin is 5 units right of the box's right edge and 5 units below its
                // top, level with the middle of the 10-unit box.
                tb.SetUserOrigin(new DPoint3d(topPoint.X + (5 * unitsPerMaster), topPoint.Y - (5 * unitsPerMaster), 0));

                TextElement textElement = (TextElement)(TextHandlerBase.CreateElement(null, tb));
                SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                textElement.AddToModel();

                shape.AddToModel();

                legendCount++;
            }
        }

        /// <summary>
        /// Draw the boring casing.
        /// </summary>
        /// <param name="casingLength">Length of casing.</param>
        /// <param name="currentBoreHoleOrigin">The current bore-hole origin.</param>
        /// <param name="coreBoringSettings">The core boring settings.</param>
        /// <param name="unitsPerMaster">The units per master.</param>
        private static void DrawCasing(double casingLength, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElementIds)
        {
            //draw left line
            DPoint3d point1 = currentBoreHoleOrigin;
            // The casing is two vertical lines running down from the given origin by the casing
            // length, exaggerated like all depths. A 20 ft casing at exaggeration 150 with
            // unitsPerMaster u ends 30u below the origin.
            DPoint3d point2 = new DPoint3d(point1.X, point1.Y - (casingLength * coreBoringSettings.yScaleExaggeration / 100 * unitsPerMaster), 0);
            DSegment3d segment = new DSegment3d(point1, point2);
            LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);

            // Both casing lines use the soil-box level and an explicit weight of 6, not the
            // level's weight.
            SetElementProperties(lineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 6, "ByLevel");

            boreHoleElementIds.Add(lineElement);

            //draw right line
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            // The right line is one bore-hole width to the right, scaled by the annotation scale,
            // and ends at the same depth as the left line.
            point1 = new DPoint3d(point1.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, point1.Y, 0);
            point2 = new DPoint3d(point1.X, point2.Y, 0);
            segment = new DSegment3d(point1, point2);
            lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);
            SetElementProperties(lineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 6, "ByLevel");
            boreHoleElementIds.Add(lineElement);
        }

        /// <summary>
        /// Draw the "N" symbol which represents the location of the top of the bore-hole.
        /// </summary>
        /// <param name="currentBoreHoleOrigin">The current bore-hole origin.</param>
        /// <param name="unitsPerMaster">The units per master.</param>
        /// <param name="boreHoleElements"></param>
        private static void DrawTopOfBoring(DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            // Draws the horizontal top line and an N label at its left end. With UorPerMaster and
            // annotation scale 1, BoreHoleWidth 2 and MinorTickLength 1, an origin at X 0 gives a
            // line from -3 to 2: one full width plus a tick to the left, and half a width plus a
            // tick to the right.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            DPoint3d point1 = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y, 0);
            DPoint3d point2 = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y, 0);
            //DPoint3d point 1 is the one that draws the line so if we adjust the point the horizontal ticks will get cut off. this part controls the ticks
            point2.X = point2.X - coreBoringSettings.MinorTickLength * unitsPerMaster;
            point1 = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster * currentAnnoScale + coreBoringSettings.MinorTickLength * unitsPerMaster, point2.Y, 0);

            DSegment3d segment = new DSegment3d(point2, point1);
            LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);

            SetElementProperties(lineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

            boreHoleElements.Add(lineElement);

            DgnTextStyle textStyle = coreBoringSettings.textStyle;
            string cmd = "textstyle active " + textStyle.Name;
            textStyle.SetProperty(TextStyleProperty.LineSpacing, 2u);

            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
            tb.AppendText("N");

            double txtHeight;
            textStyle.GetProperty(TextStyleProperty.Height, out txtHeight);
            // The N sits at the line's left end, raised by a quarter of the minor tick length.
            tb.SetUserOrigin(new DPoint3d(point2.X, point2.Y + (coreBoringSettings.MinorTickLength / 4 * unitsPerMaster * currentAnnoScale), 0));

            TextElement textElement = (TextElement)(TextHandlerBase.CreateElement(null, tb));
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

            boreHoleElements.Add(textElement);
        }

        /// <summary>
        /// Draw vertical tick marks for BlowCounts
        /// </summary>
        /// <param name="tickPointOrigin"></param>
        /// <param name="coreBoringSettings"></param>
        /// <param name="blowCountData"></param>
        /// <param name="unitsPerMaster"></param>
        /// <param name="leftPt"></param>
        /// <param name="boreHoleElements"></param>
        private static DPoint3d DrawBlowCountTickMarks(DPoint3d tickPointOrigin, CoreBoringSettings coreBoringSettings, BlowCount blowCountData, double unitsPerMaster, DPoint3d leftPt, List<Element> boreHoleElements)
        {
            // Draws one blow count as a short tick pointing left from tickPointOrigin at the
            // sample depth, with the count as text one unit further left. Nothing is drawn when
            // Count is empty. The tick length is the minor tick length scaled by the annotation
            // scale.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            double tickLength = coreBoringSettings.MinorTickLength * unitsPerMaster * currentAnnoScale;

            // Depth is measured down from the origin: with exaggeration 200 and unitsPerMaster u,
            // a count at 5 ft sits 10u below it.
            DPoint3d point1 = new DPoint3d(tickPointOrigin.X, tickPointOrigin.Y - (blowCountData.Depth * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100)), 0);
            DPoint3d point2 = new DPoint3d(point1.X - (tickLength), point1.Y, 0);

            if (!String.IsNullOrEmpty(blowCountData.Count))
            {
                DSegment3d segment = new DSegment3d(point1, point2);
                LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);
                SetElementProperties(lineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                boreHoleElements.Add(lineElement);

                // draw text for blow counts
                DgnTextStyle textStyle = coreBoringSettings.textStyle;
                string cmd = "textstyle active " + textStyle.Name;
                textStyle.SetProperty(TextStyleProperty.LineSpacing, 13u);

                Session.Instance.GetActiveDgnModel().SaveModelSettings();
                TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

                string blowCountText = blowCountData.Count.ToString();
                tb.AppendText(blowCountText);

                tb.SetUserOrigin(new DPoint3d((point2.X - 1 * unitsPerMaster), point2.Y, 0));

                TextElement textElement = (TextElement)(TextHandlerBase.CreateElement(null, tb));
                SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");

                boreHoleElements.Add(textElement);

                DRange3d rng;
                // The text range's low X is compared with leftPt. The caller receives the possibly
                // smaller X only through the return value and feeds it into the next call, so
                // after all counts it holds the smaller of the leftmost text edge and the starting
                // X.
                textElement.CalcElementRange(out rng);

                if (rng.Low.X < leftPt.X)
                    leftPt.X = rng.Low.X;

                return leftPt;
            }
            else return leftPt;
        }

        /// <summary>
        /// Places the named water cell at the given origin
        /// </summary>
        /// <param name="cellName"></param>
        /// <param name="coreBoringSettings"></param>
        /// <param name="cellOrigin"></param>
        /// <param name="boreHoleElements"></param>
        private static void PlaceWaterCells(string cellName, CoreBoringSettings coreBoringSettings, DPoint3d cellOrigin, List<Element> boreHoleElements)
        {
            // Builds one instance of a named shared cell at cellOrigin, scaled uniformly by the
            // active model's annotation scale, and appends it to the list without adding it to the
            // model. The cell library named in the settings is attached on every call.
            Bentley.Interop.MicroStationDGN.Application app = Utilities.ComApp;

            app.AttachCellLibrary(coreBoringSettings.cellLibraryName, Bentley.Interop.MicroStationDGN.MsdConversionMode.Never);

            Bentley.Interop.MicroStationDGN.Point3d cellPlotScale;
            cellPlotScale.X = 0;
            cellPlotScale.Y = 0;
            cellPlotScale.Z = 0;

            Bentley.Interop.MicroStationDGN.Point3d cellScale;
            cellScale.X = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            cellScale.Y = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            cellScale.Z = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            // The COM block creates a shared cell instance of the same name on the water_px level,
            // adds it to the active model and removes it again. Anything it throws is swallowed,
            // and the .NET cell below is still built.
            try
            {
                Bentley.Interop.MicroStationDGN.Matrix3d identityMatrix = app.Matrix3dIdentity();
                Bentley.Interop.MicroStationDGN.SharedCellElement cellElement = app.CreateSharedCellElement2(cellName, ref cellPlotScale, ref cellScale, true, ref identityMatrix);
                Bentley.Interop.MicroStationDGN.Level waterLevel = app.ActiveDesignFile.Levels.Find("water_px");
                cellElement.Level = waterLevel;
                app.ActiveModelReference.AddElement(cellElement);
                app.ActiveModelReference.RemoveElement(cellElement);
            }
            catch
            { }

            //expansion 
            DPoint3d expansion = new DPoint3d(Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor, Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor, Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor);
            // The cell has an identity rotation, and its expansion equals the annotation scale in
            // X, Y and Z.
            SharedCellElement sharedCell = new SharedCellElement(Session.Instance.GetActiveDgnModel(), null, cellName, cellOrigin, DMatrix3d.Identity, expansion);

            LevelCache lCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            LevelHandle levelHandle = lCache.GetLevelByName("water_px", true);

            boreHoleElements.Add(sharedCell);
        }

        /// <summary>
        /// Checks the fluid loss entries of the bore-hole; the fluid loss markers are drawn with the water level cells.
        /// </summary>
        /// <param name="currentBoreHoleOrigin"></param>
        /// <param name="boreHole"></param>
        /// <param name="coreBoringSettings"></param>
        private static void DrawFluidLosses(DPoint3d currentBoreHoleOrigin, BoreHole boreHole, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            foreach (FluidLoss fl in boreHole.FluidLosses)
            {
                if (!double.IsNaN(fl.Depth) && !double.IsNaN(fl.Percentage))
                {
                }
            }
        }

        /// <summary>
        /// Checks the artesian data of the bore-hole; the artesian cell is placed with the water level cells.
        /// </summary>
        /// <param name="currentBoreHoleOrigin"></param>
        /// <param name="boreHole"></param>
        /// <param name="coreBoringSettings"></param>
        private static void DrawArtesianData(DPoint3d currentBoreHoleOrigin, BoreHole boreHole, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            Double ardepth;
            if (Double.TryParse(boreHole.Description.ArtesianDepth, out ardepth) && !String.IsNullOrEmpty(boreHole.Description.ArtesianHead))
            {
            }
        }

        /// <summary>
        /// 	Checks if shared cell definition Element exists in the active dgn model
        /// </summary>
        /// <param name="cellName"></param>
        /// <returns></returns>
        private static bool SharedCellDefinitionExists(string cellName)
        {
            // Compares names case-insensitively against every named shared cell definition of the
            // active file. It returns true at the first match and false when none matches.
            ModelElementsCollection elements = Session.Instance.GetActiveDgnModel().GetElements();

            SharedCellDefinitionCollection scd = Session.Instance.GetActiveDgnFile().GetNamedSharedCellDefinitions();

            foreach (SharedCellDefinitionElement cell in scd)
            {
                if (cell.CellName.ToLower() == cellName.ToLower())
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Draws an entire column (bore-hole) of core boring data
        /// </summary>
        /// <param name="startPoint">The active point.</param>
        /// <param name="boreHoleData"></param>
        /// <param name="coreBoringSettings">Settings that determine how to draw the core boring.</param>
        /// <param name="minMaxElevation"></param>
        private static BoreHoleElementContainer DrawSingleBoreHole(DPoint3d startPoint, BoreHole boreHoleData, CoreBoringSettings coreBoringSettings, DoubleMinMax minMaxElevation)
        {
            // Builds every element for one hole around startPoint and returns them, with their X
            // extent, in a BoreHoleElementContainer; nothing is added to the model here. The
            // helpers run in a set order: casing, top line, header, soil boxes, footer, blow
            // counts, water cells, then lab notes for structural reports. The footer needs the
            // soil boxes first, because it is placed at the bottom point they return.
            BoreHoleElementContainer outhc = new BoreHoleElementContainer();

            DPoint3d currentBoreHoleOrigin = startPoint;
            DPoint3d currentBoreHolePointRight = startPoint;

            List<Element> boreHoleElementIds = new List<Element>();
            List<NoteElement> noteElements = new List<NoteElement>();

            double UORperMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            double topOfBoreHole;

            // An elevation that is not a number leaves 0; the NaN check catches a value that
            // parsed as NaN.
            double.TryParse(boreHoleData.Location.Elevation, out topOfBoreHole);

            if (double.IsNaN(topOfBoreHole))
            {
                topOfBoreHole = 0;
            }

            //shift bore origin down to start at 0
            double startY = (minMaxElevation.Max - topOfBoreHole);
            // Every hole hangs from the sheet's rounded top elevation. A hole topping out at 98.2
            // on a sheet whose Max is 100 starts 1.8 ft down, drawn 1.8u below startPoint at
            // exaggeration 100 with UorPerMaster u. This lines up equal elevations across the
            // sheet.
            DPoint3d rightPoint = new DPoint3d(startPoint.X, startPoint.Y - (startY * UORperMaster * coreBoringSettings.yScaleExaggeration / 100));
            DPoint3d lPt = rightPoint;
            DPoint3d bottomPt = rightPoint;

            // Casing is drawn only when the length parses to a value greater than 0.
            double.TryParse(boreHoleData.Description.CasingLength, out double casingLength);
            if (casingLength > 0)
            {
                DrawCasing(casingLength, rightPoint, coreBoringSettings, UORperMaster, boreHoleElementIds);
            }

            DPoint3d currentBoreHoleTop = rightPoint;
            currentBoreHoleTop.X = currentBoreHoleTop.X - coreBoringSettings.MajorTickLength * UORperMaster;

            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            // Origin for the right-side items: past the box by one width and one major tick, both
            // annotation-scaled, at the hole's top Y. DrawSoilBoxes reads only its Y, to place
            // descriptions that carry an explicit depth.
            DPoint3d tickPointOrigin = new DPoint3d(rightPoint.X + coreBoringSettings.BoreHoleWidth * currentAnnoScale * UORperMaster + coreBoringSettings.MajorTickLength * UORperMaster * currentAnnoScale, currentBoreHoleTop.Y, 0);

            DrawTopOfBoring(rightPoint, coreBoringSettings, UORperMaster, boreHoleElementIds);

            DrawBoringHeaderText(boreHoleData, rightPoint, coreBoringSettings, UORperMaster, boreHoleElementIds);

            //draw the strata and get the spacing element so we cna place the footer text on the other side
            DrawSoilBoxes(boreHoleData, rightPoint, coreBoringSettings, UORperMaster, boreHoleElementIds, tickPointOrigin, out bottomPt);

            // The termination value is the top elevation minus the last stratum's depth, which is
            // the bottom of the boring: a top of 98.2 and a last depth of 45 give 53.2. Strata
            // must hold at least one entry.
            string termDepth = (topOfBoreHole - boreHoleData.Strata[boreHoleData.Strata.Count() - 1].Depth).ToString();

            //draw text lines
            DrawBoringFooterText(boreHoleData, bottomPt, coreBoringSettings, termDepth, UORperMaster, boreHoleElementIds);

            //draw tick marks for blow counts
            foreach (BlowCount bc in boreHoleData.BlowCounts)
            {
                // The left point returned by each call is fed into the next one, tracking the
                // leftmost blow-count text.
                currentBoreHolePointRight = DrawBlowCountTickMarks(lPt, coreBoringSettings, bc, UORperMaster, currentBoreHolePointRight, boreHoleElementIds);
            }

            //draw water cells
            PlaceWaterLevelCells(boreHoleData, rightPoint, coreBoringSettings, UORperMaster, boreHoleElementIds);

            //lab tests
            if (coreBoringSettings.structuralReport == true)
                DrawLabText(rightPoint, boreHoleData, coreBoringSettings, UORperMaster, boreHoleElementIds, noteElements);

            //fluid loss
            DrawFluidLosses(rightPoint, boreHoleData, coreBoringSettings, UORperMaster, boreHoleElementIds);

            //artesian flow
            DrawArtesianData(rightPoint, boreHoleData, coreBoringSettings, UORperMaster, boreHoleElementIds);

            // The X extent over all of the hole's elements, in model units relative to the shared
            // build origin; DrawSheet uses LeftLimit and RightLimit to space the holes. The start
            // values of ±999999 are replaced by the first element's range.
            DRange3d rng = new DRange3d();
            double minimum = 999999.0;
            double maximum = -999999.0;

            foreach (Element p in boreHoleElementIds)
            {
                (p as DisplayableElement)?.CalcElementRange(out rng);

                if (rng.Low.X < minimum)
                    minimum = rng.Low.X;

                if (rng.High.X > maximum)
                    maximum = rng.High.X;
            }

            outhc.LeftLimit = minimum;

            outhc.RightLimit = maximum;

            outhc.elementList = boreHoleElementIds;
            outhc.noteList = noteElements;
            return outhc;
        }

        /// <summary>
        /// Draw text boxes with leader lines
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="boreHoleData"></param>
        /// <param name="coreBoringSettings"></param>
        /// <param name="unitsPerMaster"></param>
        /// <param name="boreHoleElements"></param>
        /// <param name="noteElements"></param>
        private static void DrawLabText(DPoint3d startPoint, BoreHole boreHoleData, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements, List<NoteElement> noteElements)
        {
            // For each lab test with a numeric StartDepth, draws a bracket left of the hole
            // spanning StartDepth to EndDepth, plus a note with a leader listing the test's
            // values. A non-numeric EndDepth collapses the bracket to a single depth. Tests whose
            // StartDepth does not parse are skipped.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            foreach (LabTest lt in boreHoleData.LabTests)
            {
                double start;
                bool sdepth = Double.TryParse(lt.StartDepth, out start);
                if (sdepth)
                {
                    double end;
                    if (!Double.TryParse(lt.EndDepth, out end))
                    {
                        end = start;
                    }

                    // Bracket geometry: a top tick at StartDepth, one minor tick long, set back
                    // one width plus one tick from the origin; a vertical line down the
                    // exaggerated depth range; and a bottom tick over the same X span. Depths 10
                    // and 14 at exaggeration 100 make a bracket 4u tall.
                    DPoint3d point1 = new DPoint3d(startPoint.X - (coreBoringSettings.BoreHoleWidth + coreBoringSettings.MinorTickLength) * unitsPerMaster * currentAnnoScale, startPoint.Y - (start) * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100), 0);
                    DPoint3d point2 = new DPoint3d(point1.X - coreBoringSettings.MinorTickLength * unitsPerMaster * currentAnnoScale, point1.Y, 0);

                    DSegment3d segment = new DSegment3d(point1, point2);
                    LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);
                    SetElementProperties(lineElement, coreBoringSettings.dimensionLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                    boreHoleElements.Add(lineElement);

                    //draw lines for dimensions
                    double diffLevel = (Math.Abs(end - start)) * coreBoringSettings.yScaleExaggeration / 100;

                    DPoint3d dLinePoint1 = new DPoint3d(point2.X, point2.Y, 0);
                    DPoint3d dLinePoint2 = new DPoint3d(point2.X, point2.Y - (diffLevel) * unitsPerMaster, 0);

                    DSegment3d dSegment = new DSegment3d(dLinePoint1, dLinePoint2);
                    LineElement dLineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, dSegment);
                    SetElementProperties(dLineElement, coreBoringSettings.dimensionLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                    boreHoleElements.Add(dLineElement);

                    DPoint3d hLinePoint1 = new DPoint3d(point1.X, dLinePoint2.Y, 0);
                    DPoint3d hLinePoint2 = new DPoint3d(dLinePoint1.X, dLinePoint2.Y, 0);

                    DSegment3d hSegment = new DSegment3d(hLinePoint1, hLinePoint2);
                    LineElement hLineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, hSegment);
                    SetElementProperties(hLineElement, coreBoringSettings.dimensionLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
                    boreHoleElements.Add(hLineElement);

                    var levelKey = coreBoringSettings.dimensionLevelName;
                    // The active level is switched to the dimension level through a key-in, which
                    // changes the session's active level for everything placed afterwards.
                    Session.Instance.Keyin("active level " + levelKey);

                    Symbology symbology = new Symbology();
                    symbology.Color = SymbologyValue.ColorByLevel;
                    symbology.Weight = SymbologyValue.WeightByLevel;
                    symbology.Style = (int)SymbologyValue.StyleByLevel;

                    LevelCache lCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
                    LevelHandle levelHandle = lCache.GetLevelByName(coreBoringSettings.dimensionLevelName, true);

                    DirectionFormatter formatter = new DirectionFormatter(Session.Instance.GetActiveDgnModel());

                    // The leader points start at the middle of the bracket's vertical line and run
                    // left in two steps, each one minor tick long.
                    DPoint3d notePoint1 = new DPoint3d(dLinePoint1.X, dLinePoint1.Y - (diffLevel / 2) * unitsPerMaster, 0);
                    DPoint3d notePoint2 = new DPoint3d(notePoint1.X - coreBoringSettings.MinorTickLength * unitsPerMaster * currentAnnoScale, notePoint1.Y, 0);
                    DPoint3d notePoint3 = new DPoint3d(notePoint2.X - coreBoringSettings.MinorTickLength * unitsPerMaster * currentAnnoScale, notePoint2.Y, 0);

                    DgnTextStyle textStyle = coreBoringSettings.textStyle;
                    string cmd = "textstyle active " + textStyle.Name;
                    Session.Instance.Keyin(cmd);

                    //smaller text of lab test data
                    textStyle.SetProperty(TextStyleProperty.LineSpacing, 1u);

                    double textHeight;
                    double textWidth;
                    textStyle.GetProperty(TextStyleProperty.Height, out textHeight);
                    textStyle.GetProperty(TextStyleProperty.Width, out textWidth);
                    textStyle.SetProperty(TextStyleProperty.Height, textHeight * .75);
                    textStyle.SetProperty(TextStyleProperty.Width, textWidth * .75);

                    Session.Instance.GetActiveDgnModel().SaveModelSettings();

                    DgnModel activeModel = Session.Instance.GetActiveDgnModel();

                    TextBlock tb = new TextBlock(textStyle, activeModel);

                    NoteCellHeaderElement noteCellHeader;
                    Element leader = null;

                    if (!string.IsNullOrWhiteSpace(lt.StartDepth.ToString()))
                    {
                        // create string building for notes
                        string labHeader = string.Empty;
                        List<string> labData = new List<string>();
                        // The header shows a range or a single depth, then gets a prefix by sample
                        // type: StartDepth 10 and EndDepth 14 on a "sample" test give "Sample @
                        // 10' to 14'". Types other than sample, core and undisturbed get no prefix
                        // and no SampleN lines, though custom labels are still added.
                        if (start != end)
                        {
                            labHeader = lt.StartDepth + "' to " + lt.EndDepth + "'";
                        }
                        else
                        {
                            labHeader = lt.StartDepth + "'";
                        }
                        // Each SampleN field maps to a fixed label for each sample type, and only
                        // non-blank values produce a line, so the number of lines varies from test
                        // to test.
                        if (lt.SampleType.ToLower() == "sample")
                        {
                            labHeader = "Sample @ " + labHeader;
                            if (!string.IsNullOrWhiteSpace(lt.Sample1)) labData.Add("w% = " + lt.Sample1);
                            if (!string.IsNullOrWhiteSpace(lt.Sample2)) labData.Add("-200 = " + lt.Sample2);
                            if (!string.IsNullOrWhiteSpace(lt.Sample3)) labData.Add("PI = " + lt.Sample3);
                            if (!string.IsNullOrWhiteSpace(lt.Sample4)) labData.Add("LL = " + lt.Sample4);
                            if (!string.IsNullOrWhiteSpace(lt.Sample5)) labData.Add("OC% = " + lt.Sample5);
                            if (!string.IsNullOrWhiteSpace(lt.Sample6)) labData.Add("D50 = " + lt.Sample6);
                        }
                        else if (lt.SampleType.ToLower() == "core")
                        {
                            labHeader = "Core @ " + labHeader;
                            if (!string.IsNullOrWhiteSpace(lt.Sample1)) labData.Add("REC% = " + lt.Sample1);
                            if (!string.IsNullOrWhiteSpace(lt.Sample2)) labData.Add("RQD% = " + lt.Sample2);
                            if (!string.IsNullOrWhiteSpace(lt.Sample3)) labData.Add("γ = " + lt.Sample3);
                            if (!string.IsNullOrWhiteSpace(lt.Sample4)) labData.Add("Qu = " + lt.Sample4);
                            if (!string.IsNullOrWhiteSpace(lt.Sample5)) labData.Add("Qt = " + lt.Sample5);
                        }
                        else if (lt.SampleType.ToLower() == "undisturbed")
                        {
                            labHeader = "Undisturbed @ " + labHeader;
                            if (!string.IsNullOrWhiteSpace(lt.Sample1)) labData.Add("w% = " + lt.Sample1);
                            if (!string.IsNullOrWhiteSpace(lt.Sample2)) labData.Add("γ = " + lt.Sample2);
                            if (!string.IsNullOrWhiteSpace(lt.Sample3)) labData.Add("Cr = " + lt.Sample3);
                            if (!string.IsNullOrWhiteSpace(lt.Sample4)) labData.Add("Cc = " + lt.Sample4);
                            if (!string.IsNullOrWhiteSpace(lt.Sample5)) labData.Add("Cα = " + lt.Sample5);
                            if (!string.IsNullOrWhiteSpace(lt.Sample6)) labData.Add("Cv = " + lt.Sample6);
                            if (!string.IsNullOrWhiteSpace(lt.Sample7)) labData.Add("OCR = " + lt.Sample7);
                        }
                        // Custom labels with a non-blank name are appended after the fixed ones,
                        // written as name, space, value.
                        foreach (BoreHoleCustomLabel cl in lt.CustomLabels)
                        {
                            if (!string.IsNullOrWhiteSpace(cl.Label))
                            {
                                labData.Add(cl.Label + " " + cl.Value);
                            }
                        }

                        // The suppress option drops only the header line. The value lines are
                        // always written, each followed by a line break.
                        if (!coreBoringSettings.suppressLabTestLabels)
                        {
                            tb.AppendText(labHeader);
                            tb.AppendLineBreak();
                        }
                        for (int i = 0; i <= labData.Count - 1; i++)
                        {
                            tb.AppendText(labData[i]);
                            tb.AppendLineBreak();
                        }
                    }

                    leader = null;
                    DPoint3d[] points = { notePoint1, notePoint2, notePoint3 };

                    // The note constructor also produces its leader through the out parameter.
                    // Both get the dimension level, both go into the element list to be moved and
                    // added, and both are kept together in a NoteElement for DrawSheet.
                    noteCellHeader = new NoteCellHeaderElement(out leader, tb, coreBoringSettings.dimensionStyle, Session.Instance.GetActiveDgnModel(), points);
                    SetElementProperties(noteCellHeader, coreBoringSettings.dimensionLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                    SetElementProperties(leader, coreBoringSettings.dimensionLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

                    tb.SetUserOrigin(notePoint3);

                    NoteElement noteElement = new NoteElement();
                    noteElement.textBlock = tb;
                    noteElement.notCellHeaderElement = noteCellHeader;
                    noteElement.leaderElement = leader;

                    boreHoleElements.Add(noteCellHeader as Element);
                    boreHoleElements.Add(leader);
                    noteElement.points = points;

                    noteElements.Add(noteElement);

                    textStyle.SetProperty(TextStyleProperty.Height, textHeight);
                    textStyle.SetProperty(TextStyleProperty.Width, textWidth);

                    Session.Instance.GetActiveDgnModel().SaveModelSettings();
                }
            }
        }

        /// <summary>
        /// 	Draws the soil boxes for each layer in the core boring
        /// </summary>
        /// <param name="boreHoleData"> The bore hole data. </param>
        /// <param name="currentBoreHoleOrigin"> The current bore hole origin. </param>
        /// <param name="coreBoringSettings"> The core boring settings. </param>
        /// <param name="unitsPerMaster"> The units per master. </param>
        /// <param name="boreHoleElements"></param>
        /// <param name="pointRight"></param>
        /// <param name="bottomPt"></param>
        private static void DrawSoilBoxes(BoreHole boreHoleData, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements, DPoint3d pointRight, out DPoint3d bottomPt)
        {
            // Stacks one box per stratum, going down from the origin. Each Depth is that stratum's
            // bottom measured from the top of the hole, so a box's height is the difference from
            // the previous Depth: depths 3 and 10 give boxes 3 and 7 ft tall.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            DgnTextStyle textStyle = coreBoringSettings.textStyle;
            string cmd = "textstyle active \"" + textStyle.Name + "\"";
            Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(textStyle.Name);

            if (double.IsNaN(currentBoreHoleOrigin.Y))
            {
                currentBoreHoleOrigin.Y = 0;
            }

            DPoint3d spacingPt = new DPoint3d(0, 0, 0);
            double previousDepth = 0.0;
            foreach (Stratum stratum in boreHoleData.Strata)
            {
                //draw box
                DPoint3d[] shapePoints = new DPoint3d[4];
                shapePoints[0] = new DPoint3d(currentBoreHoleOrigin);
                shapePoints[1] = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y, 0);
                shapePoints[2] = new DPoint3d(shapePoints[1].X, shapePoints[1].Y - ((stratum.Depth - previousDepth) * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100)), 0);
                shapePoints[3] = new DPoint3d(shapePoints[0].X, shapePoints[2].Y, 0);
                spacingPt = new DPoint3d(shapePoints[3].X + (coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster * currentAnnoScale), shapePoints[3].Y, 0);
                ShapeElement shape = new ShapeElement(Session.Instance.GetActiveDgnModel(), null, shapePoints);

                SetElementProperties(shape, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                //place soil pattern if not asphalt & valid pattern exists
                if (coreBoringSettings.structuralReport)
                {
                    // Patterns are used only on structural reports. Asphalt gets a solid fill, and
                    // other names get the cell from GetPatternCellName unless it reports none, as
                    // for an empty name or a cavity.
                    if (stratum.SoilPattern.ToLower() != "asphalt")
                    {
                        bool patternBore;
                        string patCell = ReportOfCoreBorings.GetPatternCellName(stratum.SoilPattern, out patternBore);
                        if (patternBore)
                        {
                            PatternParams pParams = new PatternParams();
                            pParams.CellName = patCell;
                            pParams.Scale = coreBoringSettings.annotationScale * coreBoringSettings.adjustPatternDensity;
                            shape.AddPattern(pParams, null, 0);
                        }
                    }
                    else
                    {
                        shape.AddSolidFill(SymbologyValue.ColorByLevel, true);
                    }
                }

                boreHoleElements.Add(shape);

                // The next box starts at this box's bottom-left corner.
                currentBoreHoleOrigin = shapePoints[3];
                previousDepth = stratum.Depth;

                // Line spacing 1 and slant 45 are set on the shared style for every stratum. The
                // slant stays on that style, so text built later in other helpers uses it until
                // one of them changes it.
                textStyle.SetProperty(TextStyleProperty.LineSpacing, 1u);
                textStyle.SetProperty(TextStyleProperty.Slant, 45);
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
                //set the right side text props if report is structural
                if (coreBoringSettings.structuralReport)
                {
                    if (!String.IsNullOrEmpty(stratum.SoilDescription))
                    {
                        // Description clean-up: the text is trimmed and its tabs removed. Then the
                        // [USCS] token is replaced by a space and the code in parentheses, or the
                        // code is appended when there is no token. "Gray sand [USCS]" with USCS SP
                        // becomes "Gray sand  (SP)".
                        string soilDescriptionReplaced = stratum.SoilDescription.Trim();

                        soilDescriptionReplaced = soilDescriptionReplaced.Replace("\t", "");
                        string uscs = String.Empty;
                        if (stratum.USCS != "")
                            uscs = "(" + stratum.USCS + ")";
                        if (soilDescriptionReplaced.Contains("[USCS]"))
                        {
                            soilDescriptionReplaced = soilDescriptionReplaced.Replace("[USCS]", " " + uscs);
                        }
                        else if (!String.IsNullOrWhiteSpace(stratum.USCS))
                        {
                            soilDescriptionReplaced = soilDescriptionReplaced + " (" + stratum.USCS + ")";
                        }
                        // A description starting with [D=number] is placed at that depth below the
                        // hole's top instead of beside the box's middle, and the marker is
                        // removed: "[D=12.5]Clay" puts "Clay" 12.5 ft down, scaled by the
                        // exaggeration. A number that does not parse places the text at the top.
                        // Without a closing bracket, an error text is drawn at the box middle
                        // instead.
                        if (soilDescriptionReplaced.StartsWith("[D="))
                        {
                            int lastIndex = soilDescriptionReplaced.IndexOf(']');
                            if (lastIndex < 0)
                            {
                                soilDescriptionReplaced = "End closing elevation bracket not found";
                                DPoint3d descPoint = new DPoint3d(shapePoints[1].X + 1 * unitsPerMaster, shapePoints[0].Y - (shapePoints[0].Y - shapePoints[3].Y) / 2, 0);
                                tb.AppendText(soilDescriptionReplaced.TrimStart(' '));
                                tb.SetUserOrigin(descPoint);
                            }
                            else
                            {
                                string elevStr = soilDescriptionReplaced.Substring(3, lastIndex - 3);
                                Double.TryParse(elevStr, out Double descElev);
                                soilDescriptionReplaced = soilDescriptionReplaced.Replace("[D=", "").Replace(elevStr, "").Replace("]", "").TrimStart(' ');
                                DPoint3d descPoint = new DPoint3d(shapePoints[1].X + 2 * unitsPerMaster, pointRight.Y - descElev * unitsPerMaster * coreBoringSettings.yScaleExaggeration / 100, 0);
                                // Wraps at Settings.Default.DescriptionLength. Lines are appended
                                // with a break between each pair and none after the last.
                                List<string> loops = WordWrap(soilDescriptionReplaced, Settings.Default.DescriptionLength);
                                if (loops.Count > 1)
                                {
                                    int i = 1;
                                    foreach (string s in loops)
                                    {
                                        tb.AppendText(s.Trim());
                                        if (i < loops.Count)
                                        {
                                            tb.AppendLineBreak();
                                            i++;
                                        }
                                    }
                                }
                                else
                                {
                                    tb.AppendText(loops[0].Trim());
                                }

                                tb.SetUserOrigin(descPoint);
                            }
                        }
                        else
                        {
                            // Default placement: 2 units right of the box, at its vertical middle.
                            DPoint3d descPoint = new DPoint3d(shapePoints[1].X + 2 * unitsPerMaster, shapePoints[0].Y - (shapePoints[0].Y - shapePoints[3].Y) / 2, 0);

                            List<string> loops = WordWrap(soilDescriptionReplaced, Settings.Default.DescriptionLength);
                            if (loops.Count > 1)
                            {
                                int i = 1;
                                foreach (string s in loops)
                                {
                                    tb.AppendText(s.Trim());
                                    if (i < loops.Count)
                                    {
                                        tb.AppendLineBreak();
                                        i++;
                                    }
                                }
                            }
                            else
                            {
                                tb.AppendText(loops[0].Trim());
                            }

                            tb.SetUserOrigin(descPoint);
                        }

                        try
                        {
                            // Text whose length reached the wrap limit is created as a
                            // TextNodeElement, and shorter text as a TextElement. If the created
                            // element does not match the cast, the catch drops this stratum's
                            // description and drawing continues.
                            if (soilDescriptionReplaced.Length >= Settings.Default.DescriptionLength)
                            {
                                TextNodeElement textElement4 = (TextNodeElement)(TextHandlerBase.CreateElement(null, tb));
                                SetElementProperties(textElement4, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                                boreHoleElements.Add(textElement4);
                            }
                            else
                            {
                                TextElement textElement5 = (TextElement)(TextHandlerBase.CreateElement(null, tb));
                                SetElementProperties(textElement5, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                                boreHoleElements.Add(textElement5);
                            }
                        }
                        catch
                        {
                        }
                    }
                }
                else //set the right side text props as if report is roadway - should only be the stratum number
                {
                    // Roadway reports label each box only with its stratum id, centred in the box,
                    // and apply no fill.
                    if (!String.IsNullOrEmpty(stratum.StratumId))
                    {
                        textStyle.SetProperty(TextStyleProperty.LineSpacing, 7u);
                        Session.Instance.GetActiveDgnModel().SaveModelSettings();

                        TextBlock tb2 = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

                        DPoint3d descPoint = new DPoint3d((shapePoints[0].X + (shapePoints[1].X - shapePoints[0].X) / 2), shapePoints[0].Y - (shapePoints[0].Y - shapePoints[3].Y) / 2, 0);

                        tb2.AppendText(stratum.StratumId);

                        tb2.SetUserOrigin(descPoint);

                        TextElement textElement3 = (TextElement)(TextHandlerBase.CreateElement(null, tb2));
                        SetElementProperties(textElement3, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                        boreHoleElements.Add(textElement3);
                    }
                }
            }

            // bottomPt comes from the last box's bottom centre, which is where the footer text
            // goes; with no strata it stays at 0,0,0.
            bottomPt = spacingPt;
        }

        /// <summary>
        /// Splits the text into lines no longer than the given length, breaking at spaces and punctuation where possible.
        /// </summary>
        /// <param name="text"></param>
        /// <param name="maxLineLength"></param>
        /// <returns></returns>
        public static List<string> WordWrap(string text, int maxLineLength)
        {
            // Returns the text as trimmed lines. "Gray silty sand, wet" with a limit of 10 gives
            // "Gray silty" and "sand, wet", and empty text gives a list with one empty string.
            List<string> strings = new List<string>();
            int index;
            int offset = 0;
            char[] trims = new char[] {' ', '\r', '\n', '\t'};
            do
            {
                // When the rest of the text fits, the line runs to the end. Otherwise it ends just
                // after the last space or punctuation at or before offset + maxLineLength. In the
                // example, the space at index 10 ends the first line at 11.
                index = (offset + maxLineLength) > text.Length ? text.Length : Math.Max(
                    text.LastIndexOfAny(new char[] {' ', ',', '.', '?', '!', ':', ';', '\n', '\r', '\t'},
                        Math.Min(text.Length - 1, offset + maxLineLength)) + 1, 0);
                // Having no break character after offset means a word longer than the limit, so
                // the line is cut at exactly maxLineLength characters.
                if (index <= offset)
                    index = Math.Min(offset + maxLineLength, text.Length);
                // Spaces, tabs and line breaks are trimmed from both ends of each line.
                strings.Add(text.Substring(offset, index - offset).Trim(trims));
                offset = index;
            } while (index < text.Length);
            return strings;
        }

        private static List<string> WrapText(string inputText, int lineLength)
        {
            // A second wrapper. Text that fits after trimming and collapsing double spaces is
            // returned as one line. Longer text is cut into pieces of exactly lineLength
            // characters with no regard for word breaks, and each piece is removed from the
            // remainder with string.Replace.
            List<string> wrappedText = new List<string>();
            string[] wordOfInputString = inputText.Split(' ');
            int lengthCount;
            string curString;
            if (wordOfInputString.Length > 0)
            {
                for (int i = 0; i < wordOfInputString.Length - 1; i++)
                {
                    //Spaces have been added to front and back of words while splitting.
                    wordOfInputString[i] = wordOfInputString[i].Trim();
                }
            }
            lengthCount = 0;
            curString = "";

            inputText = inputText.Trim();
            inputText = inputText.Replace("  ", " ");
            // Double spaces collapse one pair at a time before this length check, so a run of
            // three spaces becomes two.
            if (inputText.Length <= lineLength)
            {
                wrappedText.Add(inputText);
                return wrappedText;
            }

            string tempSubString = inputText.Trim();
            while (tempSubString.Length > 0 && !String.IsNullOrWhiteSpace(tempSubString))
            {
                if (tempSubString.Length < lineLength)
                {
                    wrappedText.Add(tempSubString);
                    tempSubString = string.Empty;
                }
                else
                {
                    string subStr = tempSubString.Substring(0, lineLength);
                    wrappedText.Add(subStr);

                    tempSubString = tempSubString.Replace(subStr, "");
                }
            }

            string[] tempSubs = inputText.Split(' ');
            return wrappedText;
        }

        /// <summary>
        /// A lazy extension method that yields each start index of searchstring. It resumes
        /// searching after the previous match, so matches never overlap: "aaaa" with "aa" yields 0
        /// and 2. Nothing runs until the result is enumerated.
        /// </summary>
        private static IEnumerable<int> AllIndexesOf(this string str, string searchstring)
        {
            int minIndex = str.IndexOf(searchstring);
            while (minIndex != -1)
            {
                yield return minIndex;
                minIndex = str.IndexOf(searchstring, minIndex + searchstring.Length);
            }
        }

        /// <summary>
        /// Adds a collection of element to a new or existong named group.
        /// </summary>
        /// <param name="elements"></param>
        /// <param name="groupName"></param>
        /// <param name="description"></param>
        private static NamedGroup AddToNamedGroup(List<Element> elements, string groupName, string description)
        {
            // Finds the named group in the active model, or creates one with default flags. It
            // then adds each element by its ElementId with default member flags and writes the
            // group to the file before returning it.
            DgnModel model = Session.Instance.GetActiveDgnModel();
            NamedGroupCollection groups = new NamedGroupCollection(model);
            NamedGroup group = groups.FindByName(groupName);
            if (group == null)
            {
                NamedGroupFlags flags = new NamedGroupFlags();
                group = new NamedGroup(groupName, description, flags, model);
            }

            NamedGroupMemberFlags nmFlags = new NamedGroupMemberFlags();

            foreach (Element el in elements)
                group.AddMember(el.ElementId, model, nmFlags);
            group.WriteToFile(true);
            return group;
        }

        /// <summary>
        /// Draws lines of text along the bottom of the core boring.
        /// </summary>
        /// <param name="boreHoleData"> The bore hole data. </param>
        /// <param name="origin"> The current boring origin, used to calculate where bottom of boring is. </param>
        /// <param name="coreBoringSettings"> The core boring settings. </param>
        /// <param name="terminationDepth"> The termination depth.</param>
        /// <param name="unitsPerMaster"> The units per master.</param>
        /// <param name="boreHoleElements"></param>
        private static void DrawBoringFooterText(BoreHole boreHoleData, DPoint3d origin, CoreBoringSettings coreBoringSettings,
            string terminationDepth, double unitsPerMaster, List<Element> boreHoleElements)
        {
            // Builds one multi-line text node at origin, the bottom point returned by
            // DrawSoilBoxes. It holds an optional water note, the termination line and an optional
            // casing line, separated by blank lines.
            if (double.IsNaN(origin.Y))
            {
                origin.Y = 0;
            }

            DgnTextStyle textStyle = coreBoringSettings.textStyle;
            string cmd = @"textstyle active " + textStyle.Name;

            // Sets the COM active text style, and further down the session's text style name, to
            // the settings style before building text.
            Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(textStyle.Name);

            textStyle.SetProperty(TextStyleProperty.LineSpacing, 6u);

            Session.Instance.GetActiveDgnModel().SaveModelSettings();
            TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

            Bentley.MstnPlatformNET.Settings.TextStyleName = textStyle.Name;

            // When both the zero-hour and 24-hour water depths are blank, two blank lines and the
            // literal GNE are written first.
            if (String.IsNullOrWhiteSpace(boreHoleData.Description.ZeroHourWaterDepth.ToString()) && String.IsNullOrWhiteSpace(boreHoleData.Description.TwentyFourWaterDepth.ToString()))
            {
                tb.AppendLineBreak();
                tb.AppendLineBreak();
                tb.AppendText("GNE");
            }
            tb.AppendLineBreak();
            tb.AppendLineBreak();

            // Falls back to the elevation text when the termination value does not parse;
            // otherwise the value is rounded to two decimals, so 53.2049 becomes 53.2.
            string terminationElevationOrDepth = boreHoleData.Location.Elevation.ToString();
            double termElev = 0.0;
            if (Double.TryParse(terminationDepth, out termElev))
            {
                terminationElevationOrDepth = Math.Round(termElev, 2).ToString();
            }

            // Both report types print the same number; only the wording differs.
            if (coreBoringSettings.structuralReport)
            {
                tb.AppendText("Boring Terminated \r\n at Elev. " + terminationElevationOrDepth + "ft");
            }
            else
            {
                tb.AppendText("Boring Terminated \r\n at Depth " + terminationElevationOrDepth + "ft");
            }

            // The casing line appears whenever the casing value is neither blank nor NaN in any
            // letter case. This includes 0, which DrawSingleBoreHole does not draw as casing
            // lines.
            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.CasingLength.ToString()) && boreHoleData.Description.CasingLength.ToString().ToLower() != "nan")
            {
                tb.AppendLineBreak();
                tb.AppendLineBreak();
                tb.AppendText("Casing Length " + boreHoleData.Description.CasingLength.ToString() + "ft");
            }

            origin.Y = origin.Y;

            tb.SetUserOrigin(origin);

            // The block always contains line breaks, which is why the created element is cast to
            // TextNodeElement.
            TextNodeElement textElement = (TextNodeElement)(TextHandlerBase.CreateElement(null, tb));
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

            boreHoleElements.Add(textElement);
        }

        /// <summary>
        /// Creates the bore-hole header labels and values.
        /// </summary>
        /// <param name="boreHoleData"> The bore hole data. </param>
        /// <param name="origin"> The bore-hole top (used for calculating position). </param>
        /// <param name="coreBoringSettings"> The core boring settings. </param>
        /// <param name="unitsPerMaster"> The units per master. </param>
        /// <param name="boreHoleElements"></param>
        private static void DrawBoringHeaderText(BoreHole boreHoleData, DPoint3d origin, CoreBoringSettings coreBoringSettings, double unitsPerMaster, List<Element> boreHoleElements)
        {
            // Draws the header as two text nodes side by side, labels on the left and values on
            // the right, plus a tick from the hole's top up toward them. Each row is added to both
            // blocks under the same non-blank test, so the nth label and the nth value share a
            // line.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            if (double.IsNaN(origin.Y))
            {
                origin.Y = 0;
            }

            //labels
            DPoint3d labelOrigin = new DPoint3d(origin.X + coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster * currentAnnoScale, origin.Y, origin.Z);

            // Roadway headers centre on a quarter of the hole width instead of a half.
            if (coreBoringSettings.structuralReport == false)
                labelOrigin = new DPoint3d(origin.X + coreBoringSettings.BoreHoleWidth / 2 / 2 * unitsPerMaster * currentAnnoScale, origin.Y, origin.Z);

            // The header Y is MajorTickLength above Y 0, independent of the hole's own top, so all
            // headers on a sheet sit at one height even when the tops differ. Labels start 2 units
            // left of the centre X, and values 2 units right of it.
            DPoint3d labelPoint1 = new DPoint3d(labelOrigin.X - 2 * unitsPerMaster, (coreBoringSettings.MajorTickLength) * unitsPerMaster * currentAnnoScale, 0);
            DPoint3d labelPoint2 = new DPoint3d(labelOrigin.X + 2 * unitsPerMaster, labelPoint1.Y, 0);

            DgnTextStyle textStyle = coreBoringSettings.textStyle;
            string cmd = @"textstyle active " + textStyle.Name;

            Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(textStyle.Name);

            textStyle.SetProperty(TextStyleProperty.LineSpacing, 14u);

            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

            if (!String.IsNullOrWhiteSpace(boreHoleData.BoreholeId))
            {
                tb.AppendText("Bore #");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Alignment))
            {
                tb.AppendText("Reference");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Station))
            {
                tb.AppendText("Station");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Offset))
            {
                tb.AppendText("Offset");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Northing))
            {
                tb.AppendText("Northing");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Easting))
            {
                tb.AppendText("Easting");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.StatePlaneZone))
            {
                tb.AppendText("State Plane");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Latitude))
            {
                tb.AppendText("Latitude");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Longitude))
            {
                tb.AppendText("Longitude");
                tb.AppendLineBreak();
            }

            // The elevation label and value share this test, so the text NaN in any letter case
            // hides both.
            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Elevation.ToString()) && !boreHoleData.Location.Elevation.ToString().ToLower().Contains("nan"))
            {
                tb.AppendText("Elevation");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.VerticalDatum))
            {
                tb.AppendText("Vertical Datum");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.BoringDate))
            {
                tb.AppendText("Date");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Driller))
            {
                tb.AppendText("Driller");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Hammer))
            {
                tb.AppendText("Hammer");
                tb.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Rig))
            {
                tb.AppendText("Rig");
                tb.AppendLineBreak();
            }

            #region Custom Labels

            // Custom labels come last; a break goes between entries but not after the final one.
            int iCustomLabels = boreHoleData.Description.CustomLabels.Count;
            int i = 1;
            foreach (BoreHoleCustomLabel bhcl in boreHoleData.Description.CustomLabels)
            {
                tb.AppendText(bhcl.Label);
                if (i < iCustomLabels)
                    tb.AppendLineBreak();
                i++;
            }

            #endregion Custom Labels

            tb.SetUserOrigin(labelPoint1);

            TextNodeElement textElement = (TextNodeElement)(TextHandlerBase.CreateElement(null, tb));
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(textElement);
            // The shared style's line spacing is changed to 2 before the value column is built.
            textStyle.SetProperty(TextStyleProperty.LineSpacing, 2u);
            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock tb2 = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

            if (!String.IsNullOrWhiteSpace(boreHoleData.BoreholeId))
            {
                tb2.AppendText(boreHoleData.BoreholeId);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Alignment))
            {
                tb2.AppendText(boreHoleData.Alignment);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Station))
            {
                tb2.AppendText(boreHoleData.Station);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Offset))
            {
                tb2.AppendText(boreHoleData.Offset);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Northing))
            {
                tb2.AppendText(boreHoleData.Location.Northing);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Easting))
            {
                tb2.AppendText(boreHoleData.Location.Easting);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.StatePlaneZone))
            {
                tb2.AppendText(boreHoleData.Location.StatePlaneZone);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Latitude))
            {
                tb2.AppendText(boreHoleData.Location.Latitude);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Longitude))
            {
                tb2.AppendText(boreHoleData.Location.Longitude);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.Elevation.ToString()) && !boreHoleData.Location.Elevation.ToString().ToLower().Contains("nan"))
            {
                string elev = boreHoleData.Location.Elevation.ToString();
                double n = 0.0;
                if (Double.TryParse(elev, out n))
                {
                    // The elevation is rounded to three decimals and given a foot mark: 98.23456
                    // becomes 98.235'.
                    elev = Math.Round(n, 3).ToString();
                }
                tb2.AppendText(elev + "'");
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Location.VerticalDatum))
            {
                tb2.AppendText(boreHoleData.Location.VerticalDatum);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.BoringDate.ToString()))
            {
                // Only the text before the first space is kept, dropping any time part that
                // follows it.
                string[] bDate = boreHoleData.BoringDate.Split(' ');
                if (bDate.Length > 0)
                {
                    tb2.AppendText(bDate[0]);
                }
                else
                {
                    tb2.AppendText(boreHoleData.BoringDate);
                }
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Driller))
            {
                tb2.AppendText(boreHoleData.Description.Driller);
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Hammer))
            {
                // A hammer description containing "safety" in any letter case is printed in upper
                // case.
                if (boreHoleData.Description.Hammer.ToLower().Contains("safety"))
                {
                    tb2.AppendText(boreHoleData.Description.Hammer.ToUpper());
                }
                else
                {
                    tb2.AppendText(boreHoleData.Description.Hammer);
                }
                tb2.AppendLineBreak();
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.Rig))
            {
                tb2.AppendText(boreHoleData.Description.Rig);
                tb2.AppendLineBreak();
            }

            #region Custom Labels Data

            i = 0;
            // Custom values follow the same order as their labels above, so each value lines up
            // with its label.
            foreach (BoreHoleCustomLabel bhcl in boreHoleData.Description.CustomLabels)
            {
                tb2.AppendText(bhcl.Value);
                if (i < iCustomLabels)
                    tb2.AppendLineBreak();
                i++;
            }

            #endregion Custom Labels Data

            tb2.SetUserOrigin(labelPoint2);

            TextNodeElement textElement2 = (TextNodeElement)(TextHandlerBase.CreateElement(null, tb2));
            SetElementProperties(textElement2, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(textElement2);

            DPoint3d tickPoint1 = labelOrigin;
            // A vertical tick from the label centre at the hole's top up to a third of a major
            // tick below the header's Y. With the top at 0, MajorTickLength 3, and UorPerMaster
            // and annotation scale 1, it runs from 0 to 2.
            DPoint3d tickPoint2 = new DPoint3d(labelOrigin.X, labelPoint1.Y - coreBoringSettings.MajorTickLength / 3 * unitsPerMaster * currentAnnoScale);

            DSegment3d tickSegment = new DSegment3d(tickPoint1, tickPoint2);
            LineElement tickLineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, tickSegment);
            SetElementProperties(tickLineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            boreHoleElements.Add(tickLineElement);
        }

        /// <summary>
        /// Places the ground water, artesian flow and fluid loss cells of the bore.
        /// </summary>
        /// <param name="boreHoleData"> The bore hole data. </param>
        /// <param name="currentBoreHoleOrigin"> The current bore-hole origin. </param>
        /// <param name="coreBoringSettings"> The core boring settings. </param>
        /// <param name="unitsPerMaster"> The units per master. </param>
        /// <param name="boreHoleElements"></param>
        private static void PlaceWaterLevelCells(BoreHole boreHoleData, DPoint3d currentBoreHoleOrigin, CoreBoringSettings coreBoringSettings,
            double unitsPerMaster, List<Element> boreHoleElements)
        {
            // Places a named cell for each non-blank water depth, for the artesian head and for
            // every fluid loss, each at its exaggerated depth below the hole's top. Structural
            // reports put the water cells 1.5 annotation-scaled widths left of the hole, and the
            // artesian and fluid-loss cells one width to the right. Roadway reports put all of
            // them half an unscaled width to the left.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            if (double.IsNaN(currentBoreHoleOrigin.Y))
            {
                currentBoreHoleOrigin.Y = 0;
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.ZeroHourWaterDepth))
            {
                double waterLevel;
                // A depth that does not parse leaves 0, which places the cell at the top of the
                // hole. A depth of 4.5 at exaggeration 100 with unitsPerMaster u puts the cell
                // 4.5u below the origin.
                double.TryParse(boreHoleData.Description.ZeroHourWaterDepth, out waterLevel);

                DPoint3d waterLocation = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth * 1.5 * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y - waterLevel * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);
                if (coreBoringSettings.structuralReport == false)
                    waterLocation = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, currentBoreHoleOrigin.Y - waterLevel * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);

                // draw WaterLevelCell
                PlaceWaterCells("0hr-WaterElev", coreBoringSettings, waterLocation, boreHoleElements);
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.TwentyFourWaterDepth))
            {
                double waterLevel24;
                double.TryParse(boreHoleData.Description.TwentyFourWaterDepth, out waterLevel24);

                DPoint3d waterLocation24 = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth * 1.5 * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y - waterLevel24 * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);
                if (coreBoringSettings.structuralReport == false)
                    waterLocation24 = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, currentBoreHoleOrigin.Y - waterLevel24 * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);

                // draw WaterLevelCell
                PlaceWaterCells("24hr-WaterElev", coreBoringSettings, waterLocation24, boreHoleElements);
            }

            if (!String.IsNullOrWhiteSpace(boreHoleData.Description.SeasonHiWaterDepth))
            {
                double seasonHiWaterLevel;
                double.TryParse(boreHoleData.Description.SeasonHiWaterDepth, out seasonHiWaterLevel);

                DPoint3d waterLocationSeason = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth * 1.5 * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y - seasonHiWaterLevel * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);
                if (coreBoringSettings.structuralReport == false)
                    waterLocationSeason = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, currentBoreHoleOrigin.Y - seasonHiWaterLevel * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);

                // draw WaterLevelCell
                PlaceWaterCells("SeasonHigh-WaterElev", coreBoringSettings, waterLocationSeason, boreHoleElements);
            }

            //artesian flow
            if (!string.IsNullOrWhiteSpace(boreHoleData.Description.ArtesianHead))
            {
                double ArtHeadL;
                double.TryParse(boreHoleData.Description.ArtesianHead, out ArtHeadL);

                DPoint3d waterLocationSeason = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y - ArtHeadL * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);
                if (coreBoringSettings.structuralReport == false)
                    waterLocationSeason = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, currentBoreHoleOrigin.Y - ArtHeadL * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);

                // draw WaterLevelCell
                PlaceWaterCells("ArtesianFlow", coreBoringSettings, waterLocationSeason, boreHoleElements);
            }

            //fluid loss
            if (boreHoleData.FluidLosses != null && boreHoleData.FluidLosses.Count > 0)
            {
                DgnTextStyle textStyle = coreBoringSettings.textStyle;
                string cmd = "textstyle active \"" + textStyle.Name + "\"";
                textStyle.SetProperty(TextStyleProperty.LineSpacing, 24u);
                textStyle.SetProperty(TextStyleProperty.Slant, 10);
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                foreach (FluidLoss fl in boreHoleData.FluidLosses)
                {
                    DPoint3d point1 = new DPoint3d(currentBoreHoleOrigin.X + coreBoringSettings.BoreHoleWidth * unitsPerMaster * currentAnnoScale, currentBoreHoleOrigin.Y - fl.Depth * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);
                    if (coreBoringSettings.structuralReport == false)
                        point1 = new DPoint3d(currentBoreHoleOrigin.X - coreBoringSettings.BoreHoleWidth / 2 * unitsPerMaster, currentBoreHoleOrigin.Y - fl.Depth * (coreBoringSettings.yScaleExaggeration / 100) * unitsPerMaster, 0);

                    // draw FluidLoss cell
                    PlaceWaterCells("FluidLoss", coreBoringSettings, point1, boreHoleElements);

                    DPoint3d point3 = new DPoint3d(point1.X, point1.Y, 0);
                    DPoint3d point4 = new DPoint3d(point1.X + coreBoringSettings.BoreHoleWidth * 1.5 * unitsPerMaster * currentAnnoScale, point3.Y, 0);
                    DSegment3d segment = new DSegment3d(point3, point4);
                    LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, segment);
                    SetElementProperties(lineElement, "Water_px", SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                    boreHoleElements.Add(lineElement);

                    //draw the text in relation to the cell
                    TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
                    tb.AppendText(fl.Percentage + "%");

                    tb.SetUserOrigin(new DPoint3d(point4.X, point4.Y, 0));

                    TextElement textElement2 = (TextElement)(TextHandlerBase.CreateElement(null, tb));
                    SetElementProperties(textElement2, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, SymbologyValue.WeightByLevel, "ByLevel");
                    boreHoleElements.Add(textElement2);
                }
            }
        }

        /// <summary>
        ///	 Gets the cell name corresponding to the soil pattern specified.
        /// </summary>
        /// <param name="soilType"> Type of the soil. </param>
        /// <param name="patternBore"></param>
        private static string GetPatternCellName(string soilType, out bool patternBore)
        {
            // Maps a soil name, ignoring case, to a pattern cell name, and reports through
            // patternBore whether a pattern should be drawn. Muck and peat share Pat-Muck, and
            // debristrash maps to Pat-Debris. A cavity or an empty name gives no pattern. Any
            // other name gets Pat- prefixed to the name as given, so Sand becomes Pat-Sand.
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
        /// Draws a scaled marked for each 5 foot difference in elevation
        /// starting at "startPoint"
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="scaleLength"></param>
        /// <param name="coreBoringSettings"></param>
        /// <param name="maxElevation"></param>
        /// <param name="scaleSide">right scale=-1, left scale=1 </param>
        private static void DrawScale(DPoint3d startPoint, double scaleLength, CoreBoringSettings coreBoringSettings, double maxElevation, Side scaleSide)
        {
            // Draws a vertical elevation or depth axis straight into the model. It consists of a
            // main line scaleLength feet long, exaggerated, a rotated title, a labelled major tick
            // every 5 ft and a minor tick every foot.
            var currentAnnoScale = Session.Instance.GetActiveDgnModel().GetModelInfo().AnnotationScaleFactor;
            int sideVal = (int)scaleSide;

            double unitsPerMaster = Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;
            double majorTickLength = coreBoringSettings.MajorTickLength * unitsPerMaster * currentAnnoScale;
            double minorTickLength = coreBoringSettings.MinorTickLength * unitsPerMaster * currentAnnoScale;

            // From here on scaleLength is in exaggerated feet, and the tick counts below divide
            // the exaggeration back out. Example: 23 ft at 200 becomes 46, giving ceil(23 / 5) = 5
            // intervals and so 6 major ticks, and 23 foot intervals and so 24 minor ticks.
            scaleLength = scaleLength * (coreBoringSettings.yScaleExaggeration / 100);

            DPoint3d scalePoint2 = new DPoint3d(startPoint.X, startPoint.Y - (scaleLength * unitsPerMaster));

            //draw the big line
            DSegment3d messageLine = new DSegment3d(startPoint, scalePoint2);
            LineElement lineElement = new LineElement(Session.Instance.GetActiveDgnModel(), null, messageLine);

            SetElementProperties(lineElement, coreBoringSettings.soilboxLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");

            lineElement.AddToModel();

            //draw vertical feet text
            DgnTextStyle textStyle = coreBoringSettings.textStyle;
            string cmd = "textstyle active " + textStyle.Name;
            Utilities.ComApp.ActiveSettings.TextStyle = Utilities.ComApp.ActiveDesignFile.TextStyles.Find(textStyle.Name);
            Session.Instance.Keyin(cmd);

            DPoint3d textPoint = new DPoint3d(startPoint.X - (coreBoringSettings.MajorTickLength * 2 * unitsPerMaster * currentAnnoScale), startPoint.Y - (startPoint.Y - scalePoint2.Y) / 2, 0);
            // The two matrices are opposite quarter turns about Z, so the title reads one way on a
            // left axis and the other way on a right axis. The right-side title is also placed two
            // major ticks right of the line instead of left.
            DMatrix3d textMatrix = new DMatrix3d(0, -1, 0, 1, 0, 0, 0, 0, 1);

            textStyle.SetProperty(TextStyleProperty.LineSpacing, 8u);

            if (sideVal == -1)
            {
                textMatrix = new DMatrix3d(0, 1, 0, -1, 0, 0, 0, 0, 1);
                textPoint = new DPoint3d(startPoint.X + (coreBoringSettings.MajorTickLength * 2 * unitsPerMaster * currentAnnoScale), startPoint.Y - (startPoint.Y - scalePoint2.Y) / 2, 0);
            }

            Session.Instance.GetActiveDgnModel().SaveModelSettings();

            TextBlock tb = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());

            if (coreBoringSettings.structuralReport == true)
            {
                tb.AppendText("ELEVATION (FEET)");
            }
            else
            {
                tb.AppendText("DEPTH (FEET)");
            }
            tb.SetUserOrigin(textPoint);
            tb.SetOrientation(textMatrix);
            TextElement textElement = (TextElement)(TextHandlerBase.CreateElement(null, tb));
            SetElementProperties(textElement, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
            // Every line and text here is added to the model as soon as it is built, not collected
            // in a list.
            textElement.AddToModel();

            //top down
            int numberOfTickIntervals = (int)(Math.Ceiling(scaleLength / (coreBoringSettings.yScaleExaggeration / 100) / 5));

            for (int i = 0; i <= numberOfTickIntervals; i++)
            {
                //begin the first tick point at the 0 point of the origin
                DPoint3d tickPoint1 = new DPoint3d(startPoint.X, startPoint.Y - ((i * 5) * unitsPerMaster * (coreBoringSettings.yScaleExaggeration / 100)), 0);
                DPoint3d tickPoint2 = new DPoint3d(tickPoint1.X + ((sideVal * majorTickLength)), tickPoint1.Y, 0);

                messageLine = new DSegment3d(tickPoint1, tickPoint2);
                // Each tick is created with the main line as its template element.
                LineElement majorTick = new LineElement(Session.Instance.GetActiveDgnModel(), lineElement, messageLine);
                majorTick.AddToModel();

                //create text
                if (!(sideVal == -1))
                {
                    textStyle.SetProperty(TextStyleProperty.LineSpacing, 13u);
                }
                else
                {
                    textStyle.SetProperty(TextStyleProperty.LineSpacing, 1u);
                }
                Session.Instance.GetActiveDgnModel().SaveModelSettings();

                TextBlock tb2 = new TextBlock(textStyle, Session.Instance.GetActiveDgnModel());
                // Labels step down from maxElevation by 5 per tick: starting at 105 they read 105,
                // 100, 95. Roadway reports show the absolute value, so negative values print
                // without a sign.
                string eOrdText = (maxElevation - (i * 5)).ToString();

                if (!coreBoringSettings.structuralReport)
                {
                    eOrdText = Math.Abs((maxElevation - (i * 5))).ToString();
                }
                tb2.AppendText(eOrdText);

                // Each label sits half a minor tick on the opposite side of the axis from the
                // ticks.
                tb2.SetUserOrigin(new DPoint3d(tickPoint1.X - (sideVal * (minorTickLength / 2)), tickPoint2.Y, 0));

                TextElement textElement2 = (TextElement)(TextHandlerBase.CreateElement(null, tb2));
                SetElementProperties(textElement2, coreBoringSettings.textLevelName, SymbologyValue.ColorByLevel, 1, "ByLevel");
                textElement2.AddToModel();
            }

            //draw ticks every foot down the scale
            int numberOfFootTicks = (int)(scaleLength / (coreBoringSettings.yScaleExaggeration / 100));
            for (int i = 0; i <= numberOfFootTicks; i++)
            {
                DPoint3d tickPoint1 = new DPoint3d(startPoint.X, startPoint.Y - (i * unitsPerMaster * coreBoringSettings.yScaleExaggeration / 100), 0);
                DPoint3d tickPoint2 = new DPoint3d(tickPoint1.X + (sideVal * minorTickLength), tickPoint1.Y, 0);

                messageLine = new DSegment3d(tickPoint1, tickPoint2);
                LineElement minorTick = new LineElement(Session.Instance.GetActiveDgnModel(), lineElement, messageLine);

                minorTick.AddToModel();
            }
        }

        /// <summary>
        /// 	Gets the top and bottom elevation extents for the bore-holes specified.
        /// </summary>
        /// <param name="startBore"> The start bore. </param>
        /// <param name="endBore"> The end bore. </param>
        /// <param name="boreHoleDataArray"> The bore hole data array. </param>
        /// <returns> </returns>
        private static DoubleMinMax GetSheetElevationExtents(int startBore, int endBore, BoreHole[] boreHoleDataArray)
        {
            // Max is the highest top elevation among the given holes, and Min is the lowest
            // bottom, taken as top minus the last stratum's depth. A top that is NaN, empty or
            // unparsable counts as 0. Every hole needs at least one stratum.
            double maximum = -999999;
            double minimum = 999999;

            double elev;

            for (int i = startBore; i <= endBore; i++)
            {
                if (boreHoleDataArray[i].Location.Elevation.ToString().ToLower() == "nan" || boreHoleDataArray[i].Location.Elevation.ToString() == "")
                {
                    elev = 0;
                }
                else
                {
                    double.TryParse(boreHoleDataArray[i].Location.Elevation, out elev);
                }

                if (elev > maximum)
                    maximum = elev;

                int index = boreHoleDataArray[i].Strata.Count - 1;
                if ((elev - boreHoleDataArray[i].Strata[index].Depth) < minimum)
                {
                    minimum = elev - boreHoleDataArray[i].Strata[index].Depth;
                }
            }
            // Both ends are snapped to multiples of 5 after being shifted 2.5 outward: a top of
            // 98.2 gives round(20.14) * 5 = 100, and a bottom of 53.2 gives round(10.14) * 5 = 50.
            // Math.Round rounds halves to even, so a top of exactly 95 gives 100 while one of
            // exactly 90 stays 90.
            maximum = Math.Round(((maximum + 2.5) / 5)) * 5;
            minimum = Math.Round(((minimum - 2.5) / 5)) * 5;
            return new DoubleMinMax(minimum, maximum);
        }

        /// <summary>
        /// Returns the text style object of the style specified by the name passed in.
        /// </summary>
        /// <param name="textStyleName">Name of the text style.</param>
        /// <returns></returns>
        public static DgnTextStyle GetTextStyleByName(string textStyleName)
        {
            // Searches the active file's text styles by case-insensitive name first, then each
            // style library the DgnLib iterator yields, loading each file before reading its
            // styles. It returns the first match, or null when none is found.
            DgnTextStyle textStyle = null;

            DgnFile activeFile = Session.Instance.GetActiveDgnFile();
            TextStyleCollection textStyles = activeFile.GetTextStyles();
            foreach (DgnTextStyle ts in textStyles)
            {
                if (ts.Name.ToLower() == textStyleName.ToLower())
                {
                    textStyle = ts;
                    break;
                }
            }

            if (textStyle == null)
            {
                DgnLibIterator dgnFiter = new DgnLibIterator(DgnLibSelector.TextStyles);
                foreach (DgnFile df in dgnFiter)
                {
                    StatusInt stat;
                    df.LoadDgnFile(out stat);
                    TextStyleCollection textStyles2 = df.GetTextStyles();

                    string fname = df.GetFileName();
                    foreach (DgnTextStyle ts in textStyles2)
                    {
                        if (ts.Name.ToLower() == textStyleName.ToLower())
                        {
                            // A match found in a library is returned at once, ending the search.
                            return ts;
                        }
                    }
                }
            }
            return textStyle;
        }

        /// <summary>
        /// Returns the dimension style object of the style specified by the name passed in.
        /// </summary>
        /// <param name="dimensionStyleName">Name of the dimension style.</param>
        /// <returns></returns>
        public static DimensionStyle GetDimensionStyleByName(string dimensionStyleName)
        {
            // The same two-stage lookup as GetTextStyleByName, applied to dimension styles: the
            // active file first, then libraries, returning null when no name matches.
            DimensionStyle dimensionStyle = null;

            DgnFile activeFile = Session.Instance.GetActiveDgnFile();
            DimensionStyleCollection dimensionStyles = activeFile.GetDimensionStyles();

            foreach (DimensionStyle ds in dimensionStyles)
            {
                if (ds.Name.ToLower() == dimensionStyleName.ToLower())
                {
                    dimensionStyle = ds;
                    break;
                }
            }

            if (dimensionStyle == null)
            {
                DgnLibIterator dgnFiter = new DgnLibIterator(DgnLibSelector.DimStyles);
                foreach (DgnFile df in dgnFiter)
                {
                    StatusInt stat;
                    df.LoadDgnFile(out stat);
                    DimensionStyleCollection dimensionStyles2 = df.GetDimensionStyles();

                    string fname = df.GetFileName();
                    foreach (DimensionStyle ds in dimensionStyles2)
                    {
                        if (ds.Name.ToLower() == dimensionStyleName.ToLower())
                        {
                            return ds;
                        }
                    }
                }
            }
            return dimensionStyle;
        }

        /// <summary>
        /// Sets the level by name, the color, the weight and a ByLevel line style on the element in
        /// memory. The caller still has to add the element to a model, either directly or through
        /// DrawSheet.
        /// </summary>
        private static void SetElementProperties(Element element, string levelName, uint color, uint weight, string lineStyleName)
        {
            ElementPropertiesSetter setter = new ElementPropertiesSetter();

            LevelCache lCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            LevelHandle levelHandle = lCache.GetLevelByName(levelName, true);

            setter.SetLevel(levelHandle.LevelId);
            setter.SetColor(color);
            setter.SetWeight(weight);
            setter.SetLinestyle((int)SymbologyValue.StyleByLevel, null);

            LsSystemMap lsSysMap = LsSystemMap.GetSystemMap();
            LsMapEntriesCollection lsMapColl = lsSysMap.GetLsMapEntries();

            setter.Apply(element);
        }

        #endregion Supporting Private Methods
    }
}
