/*
 * Gathers the settings for a quantity takeoff report inside AutoCAD and runs it. When the control
 * loads, the baseline alignment combo is filled, and picking an alignment fills and enables the
 * station and offset boxes. The station pick buttons prompt for a point while
 * StationSelectionInputMonitor draws live station feedback, and each text box is reformatted and
 * checked in its Validating handler, with its own ErrorProvider showing failures. Compute Takeoff
 * checks the pay item source, runs IsValidUserInput, collects GetQuantityReportsPaletteData plus
 * any pay items chosen in the separate pay item palette, hands them to
 * TakeoffManager.ComputeQuantityTakeoff and shows the results. The pay item file path in
 * _aecMergeFilePath is shared state: the constructor sets it, the File menu replaces it, and both
 * the pay item palette and the takeoff read it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Geometry;

using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Settings;
using Autodesk.Civil;

using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;

using GalviVio.Data_Classes;

// The missing main class GalviVio is the takeoff engine (209's QuantityTakeoffManager, built here).
using TakeoffManager = QuantityTakeoffManagerCore.QuantityTakeoffManager;
using Point = System.Drawing.Point;

namespace GalviVio
{
    public partial class QuantityReportsPalette : UserControl
    {

        #region " Private Variables "

        /// <summary>
        /// Created on the first Pay Item Filters click and reused on later clicks; the Dispose
        /// override in the designer part disposes it together with the components container.
        /// </summary>
        private PaletteSet _payItemPaletteSet = null;

        /// <summary>
        /// Stays null until the pay item palette set is first created, and btnComputeTakeoff_Click
        /// then sends an empty pay item list. The palette is built with the value _aecMergeFilePath
        /// has at that moment.
        /// </summary>
        public PayItemSelectionPalette PayItemPalette;

        /// <summary>
        /// One ErrorProvider per validated text box. The constructor configures each one, its
        /// Validating handler sets the error text on failure, and its Validated handler clears it
        /// by setting an empty string.
        /// </summary>
        private readonly ErrorProvider _startStationErrorProvider;
        private readonly ErrorProvider _endStationErrorProvider;
        private readonly ErrorProvider _leftOffsetErrorProvider;
        private readonly ErrorProvider _rightOffsetErrorProvider;

        /// <summary>
        /// Path of the pay item file used for takeoffs. It starts from the constructor argument and
        /// changes only through the File &gt; Load menu items. btnComputeTakeoff_Click compares it
        /// with TakeoffManager.DefaultAecMergeFilePath to decide whether to warn.
        /// </summary>
        private string _aecMergeFilePath;

        #endregion " Private Variables "

        #region " Constructors "

        /// <summary>
        /// Default Class Constructor.
        /// </summary>
        public QuantityReportsPalette(string aecMergeFilePathIn)
        {

            // Must run first, because the error providers below attach to text boxes that only
            // exist once the designer code has created them.
            InitializeComponent();

            // Kept for the lifetime of this control instance; nothing here writes it anywhere
            // else.
            _aecMergeFilePath = aecMergeFilePathIn;

            // Start Station Text Box Validation
            _startStationErrorProvider = new ErrorProvider();
            // The icon sits left of the box with 2 pixels of padding. A 500 ms blink rate with
            // AlwaysBlink keeps it flashing for as long as an error text is set.
            _startStationErrorProvider.SetIconAlignment(txtStartingStation, ErrorIconAlignment.MiddleLeft);
            _startStationErrorProvider.SetIconPadding(txtStartingStation, 2);
            _startStationErrorProvider.BlinkRate = 500;
            _startStationErrorProvider.BlinkStyle = ErrorBlinkStyle.AlwaysBlink;

            // End Station Text Box Validation
            _endStationErrorProvider = new ErrorProvider();
            // Same settings as the start station provider, applied to the end station box.
            _endStationErrorProvider.SetIconAlignment(txtEndingStation, ErrorIconAlignment.MiddleLeft);
            _endStationErrorProvider.SetIconPadding(txtEndingStation, 2);
            _endStationErrorProvider.BlinkRate = 500;
            _endStationErrorProvider.BlinkStyle = ErrorBlinkStyle.AlwaysBlink;

            // Left Offset Text Box Validation
            _leftOffsetErrorProvider = new ErrorProvider();
            // Same settings again, for the left offset box.
            _leftOffsetErrorProvider.SetIconAlignment(txtLeftOffset, ErrorIconAlignment.MiddleLeft);
            _leftOffsetErrorProvider.SetIconPadding(txtLeftOffset, 2);
            _leftOffsetErrorProvider.BlinkRate = 500;
            _leftOffsetErrorProvider.BlinkStyle = ErrorBlinkStyle.AlwaysBlink;

            // Right Offset Text Box Validation
            _rightOffsetErrorProvider = new ErrorProvider();
            // Same settings again, for the right offset box.
            _rightOffsetErrorProvider.SetIconAlignment(txtRightOffset, ErrorIconAlignment.MiddleLeft);
            _rightOffsetErrorProvider.SetIconPadding(txtRightOffset, 2);
            _rightOffsetErrorProvider.BlinkRate = 500;
            _rightOffsetErrorProvider.BlinkStyle = ErrorBlinkStyle.AlwaysBlink;

        }

        #endregion " Constructors "

        #region " Public Methods "

        /// <summary>
        /// Loads the Alignment ComboBoxes using all alignments in the drawing.
        /// </summary>
        public void LoadAlignmentComboBoxes()
        {

            // Clears the combo before refilling it, so calling this on every drop-down does not
            // duplicate entries. Index 0 counts as "no alignment" everywhere in this class (every
            // check uses > 0), so the first item from GetComboBoxAlignmentData is treated as a
            // placeholder. Ending on SelectedIndex = 0 drops any earlier choice. Because Clear
            // leaves the index at -1, selecting 0 raises SelectedIndexChanged, which resets the
            // station and offset boxes. An empty list makes that assignment throw, and the catch
            // shows the error box.
            try
            {
                
                // Get Alignment Data.
                List<AlignmentData> _currentAlignmentList = Utilities.GetComboBoxAlignmentData();

                // Existing selection is lost here; the last line of the try puts it back to the
                // placeholder.
                comboBoxBaselineAlignments.Items.Clear();

                foreach (AlignmentData _alignmentData in _currentAlignmentList)
                {

                    comboBoxBaselineAlignments.Items.Add(_alignmentData);

                }

                // Items are AlignmentData objects, so the combo shows their Name property.
                // btnSelectBaselineAlignment_Click relies on this when it searches by displayed
                // text.
                comboBoxBaselineAlignments.DisplayMember = "Name";

                comboBoxBaselineAlignments.SelectedIndex = 0;

            }
            catch
            {

                // Any failure, including an empty alignment list, ends here, and the combo keeps
                // whatever state it reached before the exception.
                MessageBox.Show("Unable to Load Quantity Reports Alignment ComboBoxes", "LoadAlignmentComboBoxes", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        #endregion " Public Methods "

        #region " Private Methods "

        /// <summary>
        /// Creates the Pay Item Selection Palette.
        /// </summary>
        private void CreatePayItemSelectionPalette()
        {

            // Create PayItem PaletteSet if needed.
            if (_payItemPaletteSet == null)
            {

                // Create a new Palette Set.
                _payItemPaletteSet = new PaletteSet(
                        "Pay Item Selection",           // Name of palette displayed in Tab
                        "ShowPayItemSelectionPalette",  // CommandName to display palette
                        new Guid("BC8EC99A-D397-4E19-9EE2-B4C9DAAC9B82")    // Unique identifier for palette
                        );

                // Only the first call reaches this block. The show, float, title bar, 850 by 850
                // size and (400, 100) location settings below run on every call, so each click
                // re-shows the palette and moves it back to that size and place.
                PayItemPalette = new PayItemSelectionPalette(_aecMergeFilePath);

                // Add the Tree Views to the Window Set
                _payItemPaletteSet.Add("PayItemSelectionPalette", PayItemPalette);

            }

            // Display the Window Set
            _payItemPaletteSet.Visible = true;

            // Dock the Palette
            _payItemPaletteSet.Dock = DockSides.None;

            // Locate the title bar on the left side
            _payItemPaletteSet.TitleBarLocation = PaletteSetTitleBarLocation.Left;

            //  Set the size of the palette
            _payItemPaletteSet.Size = new Size(850, 850);

            // Reset the Location
            _payItemPaletteSet.SetLocation(new Point(400, 100));

        }

        /// <summary>
        /// Returns the data from the Quantity Reports Form user controls.
        /// </summary>
        public QuantityReportsPaletteData GetQuantityReportsPaletteData()
        {

            // A new data object is returned even when reading a control fails. Fields assigned
            // before the exception keep their values, and the rest stay at their defaults.
            QuantityReportsPaletteData _qtyReportsPaletteData = new QuantityReportsPaletteData();

            try
            {

                // The report extents items are the designer's plain strings, so this cast yields
                // one of them, or null when nothing is selected.
                _qtyReportsPaletteData.ReportExtents = (string)comboBoxReportEntents.SelectedItem;

                // Station and offset fields are filled only when a real alignment (index above 0)
                // is chosen; otherwise they keep their defaults.
                if (comboBoxBaselineAlignments.SelectedIndex > 0)
                {
                    
                    _qtyReportsPaletteData.BaselineAlignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem;
                    // Parses the station text shown in the box, such as "12+34.56'", which the
                    // Validating handlers keep in that form.
                    _qtyReportsPaletteData.StartingStation = Utilities.ConvertStationToDouble(txtStartingStation.Text);
                    _qtyReportsPaletteData.EndingStation = Utilities.ConvertStationToDouble(txtEndingStation.Text);
                    // Strips the foot mark before converting, e.g. "25.5'" becomes 25.5. Text that
                    // is not a number throws here and lands in the catch below.
                    _qtyReportsPaletteData.OffsetLeft = Convert.ToDouble(txtLeftOffset.Text.Replace("'", ""));
                    _qtyReportsPaletteData.OffsetRight = Convert.ToDouble(txtRightOffset.Text.Replace("'", ""));
                                      
                }

                // The item type flags are copied whether or not an alignment is selected.
                _qtyReportsPaletteData.IncludeEntityManagerObjects = checkBoxIncludeEntityManagerObjects.Checked;
                _qtyReportsPaletteData.IncludeDrainageObjects = checkBoxIncludeDrainageObjects.Checked;
                _qtyReportsPaletteData.IncludeNonAlignmentAssociatedObjects = checkBoxIncludeNonAlignmentAssociatedObjects.Checked;
                _qtyReportsPaletteData.IncludeXrefFiles = checkBoxIncludeXrefFiles.Checked;
                // The designer sets this box to Checked but also hidden and disabled, so as the
                // form stands this passes true.
                _qtyReportsPaletteData.OutputUpperCase = checkBoxOutputUpperCase.Checked;

            }
            catch (System.Exception e)
            {

                // Reports the failure; the partly filled object is still returned below.
                MessageBox.Show("Error Message: " + e.Message, "GetQuantityReportsPaletteData", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

            // Callers get a non-null object in every path.
            return _qtyReportsPaletteData;

        }

        /// <summary>
        /// Input monitor that monitors the user inputs to the station selection points.
        /// </summary>
        public void StationSelectionInputMonitor(System.Object sender, PointMonitorEventArgs e)
        {

            // Attached to Editor.PointMonitor only while a station pick prompt is running, and
            // called on each cursor move. A missing input context means there is nothing to draw
            // into.
            if (e.Context == null)
            {

                return;

            }

            // Everything inside is read only; the transaction is needed only to open the
            // alignment.
            try
            {

                // Start Database Transaction.
                using (Transaction _tr = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Document.Database.
                            TransactionManager.StartTransaction())
                {

                    // Reads the combo selection on every cursor move. If the cast or the open
                    // fails, the outer catch swallows it and nothing is drawn for that move.
                    AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem;

                    // Opened ForRead because the monitor only measures against the alignment.
                    Alignment _currentAlignment = (Alignment)_tr.GetObject(_alignmentData.ObjectId, OpenMode.ForRead);

                    // Assign Cursor location and zoom factors.
                    Point3d _cursorLocation = e.Context.RawPoint;

                    // Passing false keeps the nearest point on the alignment itself instead of on
                    // an extension past its ends.
                    Point3d _pointOnCurve = _currentAlignment.GetClosestPointTo(_cursorLocation, false);

                    // Compute Viewport Factors.
                    Point2d _viewPortFactors = e.Context.DrawContext.Viewport.GetNumPixelsInUnitSquare(_pointOnCurve);

                    // Resize dTextHeight based on view factors from text position.
                    double _scaleDistanceX = 10.0 / _viewPortFactors.X;
                    // Dividing 10 by the pixels per drawing unit gives the drawing distance that
                    // spans about 10 pixels on screen at this zoom. At 4 pixels per unit that is
                    // 2.5 units, so the marker circle and text stay the same on-screen size
                    // however far the view is zoomed.
                    double _scaleDistanceY = 10.0 / _viewPortFactors.Y;

                    // This inner try handles a failed station lookup by drawing a message instead
                    // of the station.
                    try
                    {

                        // Filled by StationOffset below; only the station is displayed.
                        double _station = 0;
                        double _offset = 0;

                        // Projects the raw cursor point onto the alignment. For points it cannot
                        // project, it can throw, which sends control to the "No Station Found."
                        // branch.
                        _currentAlignment.StationOffset(_cursorLocation.X, _cursorLocation.Y, ref _station, ref _offset);

                        // A red line from the cursor to the nearest point on the alignment. It is
                        // drawn as transient geometry for this cursor move only, never added to
                        // the database, and disposed right after drawing.
                        Line _pointToCurveLine = new Line(_cursorLocation, _pointOnCurve);
                        _pointToCurveLine.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red);

                        // Drawing through the monitor context shows the line only for this cursor
                        // position.
                        e.Context.DrawContext.Geometry.Draw(_pointToCurveLine);
                        _pointToCurveLine.Dispose();

                        // A red circle at the nearest point, with a radius of about 10 pixels on
                        // screen from the scale computed above.
                        Circle _stationCircle = new Circle(_pointOnCurve, Vector3d.ZAxis, _scaleDistanceX);
                        _stationCircle.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.Red);

                        e.Context.DrawContext.Geometry.Draw(_stationCircle);
                        _stationCircle.Dispose();

                        // A text entity built in memory only to show the station next to the
                        // cursor.
                        DBText _testText = new DBText();

                        // Fills in the entity's remaining properties from the database defaults,
                        // so only color, position, text and height need setting below.
                        _testText.SetDatabaseDefaults();

                        _testText.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White);

                        // Offset one scale step right and up from the cursor, so the label sits
                        // about 10 pixels away on each axis.
                        _testText.Position = _cursorLocation + new Vector3d(_scaleDistanceX, _scaleDistanceY, 0);

                        // Shows the computed station in the same format the station boxes use.
                        _testText.TextString = Utilities.ConvertDoubleToStationFormat(_station);
                        _testText.Height = _scaleDistanceY;

                        // Drawn, then disposed, like the line and circle.
                        e.Context.DrawContext.Geometry.Draw(_testText);
                        _testText.Dispose();

                    }
                    catch (System.Exception)
                    {

                        // Fallback label at the same position and size, shown when no station
                        // could be computed.
                        DBText _testText = new DBText();

                        _testText.SetDatabaseDefaults();

                        _testText.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.White);

                        _testText.Position = _cursorLocation + new Vector3d(_scaleDistanceX, _scaleDistanceY, 0);

                        _testText.TextString = "No Station Found.";
                        _testText.Height = _scaleDistanceY;

                        // Drawn and disposed the same way as the station label.
                        e.Context.DrawContext.Geometry.Draw(_testText);
                        _testText.Dispose();

                    }

                    // Commit Transaction.
                    _tr.Commit();

                }

            }
            catch (System.Exception)
            {

            }

        }

        /// <summary>
        /// Valid user input.
        /// </summary>
        private bool IsValidUserInput()
        {

            // The selected item and both station parses are evaluated before the try. A station
            // text that fails to parse therefore escapes this method and is reported by the catch
            // in btnComputeTakeoff_Click.
            AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem; ;

            // Relies on the Validating handlers having normalized the text to the station format.
            double _startStation = Utilities.ConvertStationToDouble(txtStartingStation.Text);
            double _endStation = Utilities.ConvertStationToDouble(txtEndingStation.Text);

            // Checks run in a fixed order, and the first failure shows its warning and returns
            // false, so the user sees one problem at a time.
            try
            {

                // Verify that an Alignment was selected.
                if (comboBoxBaselineAlignments.SelectedIndex <= 0)
                {

                    // Display Message Box.
                    MessageBox.Show("Warning: Baseline Alignment not selected!\n\nPlease select Baseline Alignment and try again.", "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    // Index 0 is the placeholder, so an alignment must be chosen even though the
                    // filter values are otherwise optional.
                    return false;

                }

                // Verify Starting Station is less then Ending Station
                if (_startStation > _endStation)
                {

                    // Equal start and end stations pass; only a start above the end is rejected.
                    MessageBox.Show("Warning: The Start Station filter value cannot be greater than the End Station filter value!\n\nPlease verify and correct the start and end station filter values and try again.", "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return false;

                }

                // Verify Starting Station is not less then Alignment's Starting Station
                if (_startStation < Math.Round(_alignmentData.StartingStation, 2))
                {

                    // The alignment's start is rounded to 2 decimals to match the two decimals the
                    // boxes hold. For example, a start of 12.345 rounds to 12.35, so a box showing
                    // "0+12.35'" is not rejected as lying before the alignment.
                    MessageBox.Show("Warning: The Start Station filter value cannot be less than the Alignment's starting station!\n\nPlease verify and correct the start station filter value and try again.", "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return false;

                }

                // Verify Ending Station is not greater then Alignment's Ending Station
                if (_endStation > Math.Round(_alignmentData.EndingStation, 2))
                {

                    // Likewise, an end of 1234.567 rounds to 1234.57, so a box showing "12+34.57'"
                    // passes this check.
                    MessageBox.Show("Warning: The End Station filter value cannot be greater than the Alignment's ending station!\n\nPlease verify and correct the end station filter value and try again.", "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return false;

                }

                // Verify Output Options have been specified.
                if ((checkBoxIncludeEntityManagerObjects.Checked == false) &&
                    (checkBoxIncludeNonAlignmentAssociatedObjects.Checked == false) &&
                    (checkBoxIncludeDrainageObjects.Checked == false))
                {

                    // At least one of the three item type boxes must be checked. The Xref box is
                    // not part of this rule.
                    MessageBox.Show("Warning: You must check at least one item type to include from the Output Options!\n\n" +
                        "Please check either Entity Manager, Non-Alignment Associated, or Drainage items to include in your output.",
                        "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    return false;

                }

            }
            catch (System.Exception ex)
            {
                // Something went wrong.
                MessageBox.Show("Unable to validate user input!\n\nMessage: " + ex.Message, "Quantity Takeoff Reports", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                // An unexpected error during the checks counts as invalid input.
                return false;

            }

            // User input is valid.
            return true;

        }

        /// <summary>
        /// Normalizes the box text to the station form and reports whether it parsed. The error
        /// message is set before parsing, so callers have it on failure, and it is ignored on
        /// success.
        /// </summary>
        private bool FormatStationValue(TextBox stationTextBox, out String errorMessage)
        {

            // Assigned up front because an out parameter must be set on every return path,
            // including the catch.
            errorMessage = "Invalid Station Value!\nStation value must be a Numeric Value or in 00+00.00' Format.";

            try
            {

                // Removes every '+' and foot mark before parsing, so where the plus sits does not
                // matter. "12+34", "1234" and "1+234" all parse, the last as 1234, and "1+2345"
                // parses as 12345.
                double _stationInCoreUnits = Convert.ToDouble(stationTextBox.Text.Replace("+", "").Replace("'", ""));

                // Pads to at least four integer digits with two decimals, e.g. 5 gives "0005.00"
                // and 1234.5 gives "1234.50".
                string _strStation = _stationInCoreUnits.ToString("0000.00");

                // Splits at the decimal point into the whole part and the two decimal digits.
                string _decimalValue = _strStation.Substring(0, _strStation.IndexOf("."));
                string _fractionalValue = _strStation.Substring(_strStation.IndexOf(".") + 1);

                // Whole part as an integer; a value too large for Int32 throws and the catch
                // returns false.
                int _stationIntValue = Convert.ToInt32(_decimalValue);

                // Hundreds become the part before '+' and the last two digits the part after it.
                // Tracing 1234.5 gives 12 and 34, then "12+34.50'". 12345 gives "123+45.00'", and
                // 5 gives "0+05.00'".
                string _intStationValue = (_stationIntValue / 100).ToString("0");
                string _intFractionalValue = (_stationIntValue % 100).ToString("00");

                string _strFormattedStationValue = _intStationValue + "+" + _intFractionalValue + "." + _fractionalValue + "'";

                // Writes the normalized text back into the box, so later parsing always sees one
                // format.
                stationTextBox.Text = _strFormattedStationValue;

                return true;

            }
            catch
            {

                // Any parse or format failure leaves the box text unchanged and signals failure to
                // the Validating handler.
                return false;

            }

        }

        /// <summary>
        /// Accepts any number of zero or more, with or without a trailing foot mark. It does not
        /// reformat the digits; it only makes sure there is exactly one trailing foot mark.
        /// </summary>
        private bool FormatOffsetValue(TextBox offsetTextBox, out String errorMessage)
        {

            bool _isValidOffsetValue = false;

            errorMessage = "Invalid Offset Distance Value!\nOffset Distance must be a positive number.";

            double _offsetDouble;

            // Every foot mark is removed, so "25'" and "25" both parse as 25.
            string _offsetStringIn = offsetTextBox.Text.Replace("'", "");

            if (double.TryParse(_offsetStringIn, out _offsetDouble))
            {

                // Zero is accepted, and negative values are rejected without changing the text.
                if (_offsetDouble >= 0)
                {

                    // The user's own digits are kept, so "25.50" becomes "25.50'" and not a
                    // rounded form.
                    string _strOutputOffset = _offsetStringIn + "'";

                    offsetTextBox.Text = _strOutputOffset;

                    _isValidOffsetValue = true;

                }

            }

            // False for unparsable or negative input, in which case the box text is left as typed.
            return _isValidOffsetValue;

        }

        #endregion " Private Methods "

        #region " Event Handlers "

        #region " Window Events "

        /// <summary>
        /// Form Load - Quantity Reports Form
        /// </summary>
        private void QuantityReportsPalette_Load(object sender, EventArgs e)
        {

            // Fills the alignment combo when the control first loads. LoadAlignmentComboBoxes
            // already catches its own errors, so this catch only covers anything that escapes it.
            try
            {
            
                LoadAlignmentComboBoxes();

            }
            catch (System.Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "QuantityReportsPalette_Load", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        #endregion " Window Events "

        #region " Report Extents "

        /// <summary>
        /// SelectedIndex Changed - Report Extents
        /// </summary>
        private void comboBoxReportEntents_SelectedIndexChanged(object sender, EventArgs e)
        {

            try
            {

                // Switches on the displayed text, so the cases must match the designer's item
                // strings exactly.
                switch (comboBoxReportEntents.Text)
                {

                    // Turns the current drawing inputs back on after a switch away from the sheet
                    // option.
                    case "Current Drawing":

                        comboBoxBaselineAlignments.Enabled = true;
                        btnSelectBaselineAlignment.Enabled = true;

                        btnSelectPayItems.Enabled = true;
                        btnComputeTakeoff.Enabled = true;

                        checkBoxIncludeXrefFiles.Enabled = true;

                        // Station and offset inputs come back only when a real alignment is still
                        // selected, matching the rule in
                        // comboBoxBaselineAlignments_SelectedIndexChanged.
                        if (comboBoxBaselineAlignments.SelectedIndex > 0)
                        {
                            
                            txtStartingStation.Enabled = true;
                            btnSelectStartingStation.Enabled = true;

                            txtEndingStation.Enabled = true;
                            btnSelectEndingStation.Enabled = true;

                            txtLeftOffset.Enabled = true;
                            txtRightOffset.Enabled = true;

                        }

                        break;

                    // Disables every input on the control, including the compute and pay item
                    // buttons, before handing control to a drawing command. They stay disabled
                    // until "Current Drawing" is chosen again.
                    case "Quantities by Sheet":

                        comboBoxBaselineAlignments.Enabled = false;

                        txtStartingStation.Enabled = false;
                        txtEndingStation.Enabled = false;

                        txtLeftOffset.Enabled = false;
                        txtRightOffset.Enabled = false;

                        btnSelectObjects.Enabled = false;

                        btnSelectBaselineAlignment.Enabled = false;

                        btnSelectStartingStation.Enabled = false;
                        btnSelectEndingStation.Enabled = false;

                        btnSelectPayItems.Enabled = false;

                        btnComputeTakeoff.Enabled = false;

                        checkBoxIncludeXrefFiles.Enabled = false;

                        // Queues the command text on the active document; the trailing space acts
                        // as Enter so the command runs. The arguments are activate false,
                        // wrapUpInactiveDoc false and echo true, so the command is echoed to the
                        // command line.
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Document.SendStringToExecute("QuantitiesBySheet ", false, false, true);

                        break;

                    case "Multi-Sheet":

                        break;

                    case "Selection Set":

                        break;

                }

            }
            catch (System.Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "comboBoxReportEntents_SelectedIndexChanged", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// SelectedIndex Changed - Report Extents Dropdown Click
        /// </summary>
        private void comboBoxReportEntents_DropDown(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// SelectedIndex Changed - Report Extents Dropdown Closed
        /// </summary>
        private void comboBoxReportEntents_DropDownClosed(object sender, EventArgs e)
        {

        }

        #endregion " Report Extents "

        #region " Extents Filtering "

        /// <summary>
        /// DropDown Clicked - Baseline Alignments ComboBox
        /// </summary>
        private void comboBoxBaselineAlignments_DropDown(object sender, EventArgs e)
        {

            // Reloads the list each time it opens, so alignments created or renamed since the last
            // load appear. This also resets the selection to the placeholder, as
            // LoadAlignmentComboBoxes does.
            try
            {

                LoadAlignmentComboBoxes();

            }
            catch (System.Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "comboBoxBaselineAlignments_DropDown", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// SelectedIndex Changed - Load Road Baselines ComboBox
        /// </summary>
        private void comboBoxBaselineAlignments_SelectedIndexChanged(object sender, EventArgs e)
        {

            try
            {

                // A real alignment fills the station boxes with its full station range and enables
                // the filter inputs. The offset boxes keep their current text.
                if (comboBoxBaselineAlignments.SelectedIndex > 0)
                {

                    // Safe to cast only because index 0 is excluded by the check above.
                    AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem;

                    txtStartingStation.Text = Utilities.ConvertDoubleToStationFormat(_alignmentData.StartingStation);

                    txtEndingStation.Text = Utilities.ConvertDoubleToStationFormat(_alignmentData.EndingStation);

                    txtStartingStation.Enabled = true;
                    btnSelectStartingStation.Enabled = true;

                    txtEndingStation.Enabled = true;
                    btnSelectEndingStation.Enabled = true;

                    txtLeftOffset.Enabled = true;
                    txtRightOffset.Enabled = true;

                }
                else
                {

                    // Back to the placeholder: the boxes get the same default texts the designer
                    // gives them and are disabled, so GetQuantityReportsPaletteData ignores them.
                    txtStartingStation.Text = "0+00.00'";

                    txtEndingStation.Text = "99+99.99'";

                    txtStartingStation.Enabled = false;
                    btnSelectStartingStation.Enabled = false;

                    txtEndingStation.Enabled = false;
                    btnSelectEndingStation.Enabled = false;


                    // The offsets are reset only in this branch, so choosing another alignment
                    // keeps offsets the user has entered.
                    txtLeftOffset.Text = "9999'";
                    txtRightOffset.Text = "9999'";

                    txtLeftOffset.Enabled = false;
                    txtRightOffset.Enabled = false;

                }

            }
            catch (System.Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "comboBoxBaselineAlignments_SelectedIndexChanged", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// Pressed - Select Starting Station Button
        /// </summary>
        private void btnSelectStartingStation_Click(object sender, EventArgs e)
        {
            
            // Get the current document and database, and start a transaction
            Editor _currentEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // The editor and database are looked up before the try, so a failure here is not
            // caught by this handler.
            Database _currentDatabase = _currentEditor.Document.Database;

            // Order matters here: save OSMODE, turn snaps off so they cannot pull the picked
            // point, focus the drawing, attach the monitor, then prompt. The finally below undoes
            // the monitor and OSMODE steps.
            try
            {

                // Store Osnap status and set Osnap to 0.
                object _osmodeStatus = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("OSMODE");
                // With snapping off, the point the monitor previews is the point that GetPoint
                // returns.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", 0);

                // Bring AutoCAD window into focus.
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                // Live station feedback runs only for the duration of the prompt below.
                _currentEditor.PointMonitor += new PointMonitorEventHandler(StationSelectionInputMonitor);

                try
                {

                // Prompt user to select starting station point.
                PromptPointOptions _pointOptions = new PromptPointOptions("\nSelect Starting Station: \n");
                // Blocks until the user picks a point or cancels. Any status other than OK leaves
                // the start station text unchanged.
                PromptPointResult _pointResult = _currentEditor.GetPoint(_pointOptions);

                // Check for a cancel request.
                if (_pointResult.Status == PromptStatus.OK)
                {

                    Point3d _pickedPoint = _pointResult.Value;

                    // The button is enabled only when a real alignment is selected, which this
                    // cast relies on.
                    AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem;

                    // Start Database Transaction.
                    using (Transaction _currentTransaction = _currentDatabase.TransactionManager.StartTransaction())
                    {

                        Alignment _currentAlignment = (Alignment)_currentTransaction.GetObject(_alignmentData.ObjectId, OpenMode.ForRead);

                        // Guards the station lookup; the transaction is still committed below
                        // either way.
                        if (_currentAlignment != null)
                        {

                            Point3d _pointOnCurve = _currentAlignment.GetClosestPointTo(_pickedPoint, false);

                            double _station = 0;
                            double _offset = 0;

                            try
                            {

                                // Projects the picked point onto the alignment to get its station.
                                _currentAlignment.StationOffset(_pickedPoint.X, _pickedPoint.Y, ref _station, ref _offset);

                            }
                            catch (System.Exception)
                            {

                                // If the point cannot be projected, the alignment's own starting
                                // station is used instead, so the box always ends up with a value.
                                _station = _currentAlignment.StartingStation;

                            }

                            // Setting Text in code does not raise Validating, so
                            // FormatStationValue sees this value only when the box next loses
                            // focus.
                            txtStartingStation.Text = Utilities.ConvertDoubleToStationFormat(_station);

                        }

                        _currentTransaction.Commit();

                    }

                }

                }
                finally
                {

                // Runs even if the prompt throws. A new delegate wrapping the same method on the
                // same object compares equal, so this removes the handler added above.
                _currentEditor.PointMonitor -= new PointMonitorEventHandler(StationSelectionInputMonitor);

                // Restore Osnap.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", _osmodeStatus);

                }

            }
            catch (System.Exception ex)
            {

                System.Windows.Forms.MessageBox.Show("Error Message: " + ex.Message, "btnSelectStartingStation_Click", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// Pressed - Select Ending Station Button
        /// </summary>
        private void btnSelectEndingStation_Click(object sender, EventArgs e)
        {
            
            // Get the current document and database, and start a transaction
            Editor _currentEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // Same flow as the start station pick, writing to the end station box instead.
            Database _currentDatabase = _currentEditor.Document.Database;

            try
            {

                // Store Osnap status and set Osnap to 0.
                object _osmodeStatus = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("OSMODE");
                // Snaps are turned off here as well, and the finally below restores them.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", 0);

                // Bring AutoCAD window into focus.
                Autodesk.AutoCAD.Internal.Utils.SetFocusToDwgView();

                // Attached only for this prompt and removed in the finally.
                _currentEditor.PointMonitor += new PointMonitorEventHandler(StationSelectionInputMonitor);

                try
                {

                // Prompt user to select ending station point.
                PromptPointOptions _pointOptions = new PromptPointOptions("\nSelect Ending Station: \n");
                // A cancelled prompt leaves the end station text unchanged.
                PromptPointResult _pointResult = _currentEditor.GetPoint(_pointOptions);

                // Check for a cancel request.
                if (_pointResult.Status == PromptStatus.OK)
                {

                    Point3d _pickedPoint = _pointResult.Value;

                    AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem;

                    // Start Database Transaction.
                    using (Transaction _currentTransaction = _currentDatabase.TransactionManager.StartTransaction())
                    {

                        Alignment _currentAlignment = (Alignment)_currentTransaction.GetObject(_alignmentData.ObjectId, OpenMode.ForRead);

                        if (_currentAlignment != null)
                        {

                            Point3d _pointOnCurve = _currentAlignment.GetClosestPointTo(_pickedPoint, false);

                            double _station = 0;
                            double _offset = 0;

                            try
                            {

                                _currentAlignment.StationOffset(_pickedPoint.X, _pickedPoint.Y, ref _station, ref _offset);

                            }
                            catch (System.Exception)
                            {

                                // Here the fallback is the alignment's ending station instead of
                                // its start.
                                _station = _currentAlignment.EndingStation;

                            }

                            // Like the start box, this text is not reformatted until the box next
                            // loses focus.
                            txtEndingStation.Text = Utilities.ConvertDoubleToStationFormat(_station);

                        }

                        _currentTransaction.Commit();

                    }

                }

                }
                finally
                {

                // Detaches the monitor whatever the prompt's outcome.
                _currentEditor.PointMonitor -= new PointMonitorEventHandler(StationSelectionInputMonitor);

                // Restore Osnap.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("OSMODE", _osmodeStatus);

                }

            }
            catch (System.Exception ex)
            {

                System.Windows.Forms.MessageBox.Show("Error Message: " + ex.Message, "btnSelectEndingStation_Click", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// Pressed - Select Alignment Button
        /// </summary>
        private void btnSelectBaselineAlignment_Click(object sender, EventArgs e)
        {

            // Lets the user pick the alignment in the drawing instead of from the list.
            // Utilities.SelectAlignment returns null when nothing usable was picked, and then
            // nothing changes.
            try
            {

                Alignment _alignment = Utilities.SelectAlignment();

                if (_alignment != null)
                {

                    // Matches by the displayed name, which is AlignmentData.Name via
                    // DisplayMember. With duplicate names the first match wins, and -1 (not found)
                    // or 0 (the placeholder) is ignored by the check below.
                    int _indexValue = comboBoxBaselineAlignments.FindStringExact(_alignment.Name);

                    if (_indexValue >= 1)
                    {

                        // Assigning the index that is already selected would not raise
                        // SelectedIndexChanged. This branch repeats that handler's work, so the
                        // station boxes are reset to the alignment's full range and the filter
                        // inputs are enabled.
                        if (comboBoxBaselineAlignments.SelectedIndex == _indexValue)
                        {

                            AlignmentData _alignmentData = (AlignmentData)comboBoxBaselineAlignments.SelectedItem; ;

                            txtStartingStation.Text = Utilities.ConvertDoubleToStationFormat(_alignmentData.StartingStation);

                            txtEndingStation.Text = Utilities.ConvertDoubleToStationFormat(_alignmentData.EndingStation);

                            txtStartingStation.Enabled = true;
                            btnSelectStartingStation.Enabled = true;

                            txtEndingStation.Enabled = true;
                            btnSelectEndingStation.Enabled = true;

                            txtLeftOffset.Enabled = true;
                            txtRightOffset.Enabled = true;

                        }
                        else
                        {

                            // A different index raises
                            // comboBoxBaselineAlignments_SelectedIndexChanged, which fills and
                            // enables the boxes.
                            comboBoxBaselineAlignments.SelectedIndex = _indexValue;

                        }

                    }

                }

            }
            catch (System.Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "btnSelectBaselineAlignment_Click", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        #endregion " Extents Filtering "

        #region " Buttons "

        /// <summary>
        /// Pressed - Pay Items Button.
        /// </summary>
        private void btnSelectPayItems_Click(object sender, EventArgs e)
        {

            try
            {

                // Creates the pay item palette on first use and re-shows it after that.
                CreatePayItemSelectionPalette();

            }
            catch (Exception ex)
            {

                MessageBox.Show("Error Message: " + ex.Message, "btnSelectPayItems_Click", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        /// <summary>
        /// Pressed - Compute Takeoff Button
        /// </summary>
        private void btnComputeTakeoff_Click(object sender, EventArgs e)
        {

            // A pay item path other than the default triggers an OK/Cancel warning before anything
            // else. Cancel returns before any input is validated.
            if (_aecMergeFilePath != TakeoffManager.DefaultAecMergeFilePath)
            {

                if (MessageBox.Show("Warning: You are about to run the Quantity Takeoff Manager against a legacy pay item data source." +
                    "\n\n" + _aecMergeFilePath + "\n\n" +
                    "Calculating quantities against a legacy AECMERGE.xml file my not be compatible with the current PELTELIN design standards, pay items, and other project delivery requirements." +
                    "\n\n" +
                    "Note: Please use this option with care and at your own risk as you will not be working with the latest standards or requirements!" +
                    "\n\n" +
                    "Do you still wish to calculate quantities against this legacy pay item file?" +
                    "\n\n" +
                    "(If Not, please select the \"Load->Current Pay Item File\" option under the \"File\" dropdown menu to reset the pay item data source to the current default.)",
                        "Compute Quantity Takeoff", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
                {

                    return;
                
                }

            }

            // Starts empty, so when the pay item palette was never opened, the takeoff runs with
            // no pay item list.
            QuantityTakeoffData _quantityTakeoffData = new QuantityTakeoffData();
            List<String> _currentSelectedPayItems = new List<string>();

            try
            {

                // Valid user inputs.
                if (IsValidUserInput() == true)
                {

                    // Set Mouse Cursor to WaitCursor
                    Cursor.Current = Cursors.WaitCursor;

                    // Get Quantity Reports User Form data.
                    QuantityReportsPaletteData _quantityReportsPaletteData = GetQuantityReportsPaletteData();

                    // Selected pay items come from the separate palette only if it has been
                    // created.
                    if (PayItemPalette != null)
                    {

                        _currentSelectedPayItems = PayItemPalette.GetSelectedPayItems();

                    }
                    
                    // Calculate Takeoff Quantities.
                    TakeoffManager.ComputeQuantityTakeoff(_quantityReportsPaletteData, _quantityTakeoffData, "AdhocReport", _currentSelectedPayItems, _aecMergeFilePath);

                    // Take Event Messages and write to AutoCAD Event Viewer.
                    foreach (EventViewerData _eventViewer in TakeoffManager.EventViewerMessageList)
                    {

                        // After the computation, every message TakeoffManager collected is copied
                        // to the AutoCAD event viewer, whether or not results were found.
                        Utilities.WriteToAutoCADEventViewer(_eventViewer.MessageType, _eventViewer.Message);

                    }
                                        
                    // Quantity Takeoff Results Found.
                    if (_quantityTakeoffData.QuantityTakeoffObjectsList.Count > 0)
                    {

                        // Display Output Report Tabs.
                        ReportViewerForm myReportViewerForm = new ReportViewerForm(_quantityTakeoffData, _quantityReportsPaletteData.OutputUpperCase);

                        // The cursor is reset before showing the report, because the non-modal
                        // Show returns at once and the window should not open under a wait cursor.
                        Cursor.Current = Cursors.Default;

                        myReportViewerForm.Show();

                    }
                    else
                    {

                        // An empty result list gets a warning instead of an empty report window.
                        MessageBox.Show("Unable to Calculate Quantity Takeoff!\n\nMessage: No Pay Items found within selected filter criteria.",
                            "No Pay Items Found", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                    }
                    
                    // Reset Cursor
                    Cursor.Current = Cursors.Default;

                }

            }
            catch (System.Exception ex)
            {

                // Reset Cursor
                Cursor.Current = Cursors.Default;

                // Also catches the station parse errors raised at the top of IsValidUserInput, and
                // resets the cursor first.
                MessageBox.Show("Unable to Calculate Quantity Takeoff!\n\nMessage: " + ex.Message, "btnComputeTakeoff_Click", MessageBoxButtons.OK, MessageBoxIcon.Error);

            }

        }

        #endregion " Buttons "

        #region " Text Boxes "

        /// <summary>
        /// Text Boxes - Starting Station - Validating
        /// </summary>
        private void txtStartingStation_Validating(object sender, CancelEventArgs e)
        {

            // Assigned by FormatStationValue on every path.
            string _errorMessage;

            // On success the box already holds the reformatted text, and Validated then clears the
            // error. On failure, cancelling keeps focus in the box, the whole text is selected so
            // the user can retype it, and the blinking icon shows the message.
            if (!FormatStationValue(txtStartingStation, out _errorMessage))
            {

                // Cancel the event and select the text
                //      to be corrected by the user
                e.Cancel = true;
                txtStartingStation.Select(0, txtStartingStation.Text.Length);

                // Set ErrorProvider to Indicated that the text
                //      box validation failed.
                _startStationErrorProvider.SetError(txtStartingStation, _errorMessage);

            }

        }

        /// <summary>
        /// Text Boxes - Ending Station - Validating
        /// </summary>
        private void txtEndingStation_Validating(object sender, CancelEventArgs e)
        {

            string _errorMessage;

            // Same validation as the start station, for the end station box.
            if (!FormatStationValue(txtEndingStation, out _errorMessage))
            {

                // Cancel the event and select the text
                //      to be corrected by the user
                e.Cancel = true;
                txtEndingStation.Select(0, txtEndingStation.Text.Length);

                // Set ErrorProvider to Indicated that the text
                //      box validation failed.
                _endStationErrorProvider.SetError(txtEndingStation, _errorMessage);

            }

        }

        /// <summary>
        /// Text Boxes - Starting Station - Validated
        /// </summary>
        private void txtStartingStation_Validated(object sender, EventArgs e)
        {

            // Clear errors
            _startStationErrorProvider.SetError(txtStartingStation, "");

        }

        /// <summary>
        /// Text Boxes - Ending Station - Validated
        /// </summary>
        private void txtEndingStation_Validated(object sender, EventArgs e)
        {

            // Clear errors
            _endStationErrorProvider.SetError(txtEndingStation, "");

        }

        /// <summary>
        /// Text Boxes - Left Offset - Validating
        /// </summary>
        private void txtLeftOffset_Validating(object sender, CancelEventArgs e)
        {

            string _errorMessage;

            // Offsets use FormatOffsetValue, which accepts numbers of zero or more; failure keeps
            // focus here, selects the text and shows the error icon.
            if (!FormatOffsetValue(txtLeftOffset, out _errorMessage))
            {

                // Cancel the event and select the text
                //      to be corrected by the user
                e.Cancel = true;
                txtLeftOffset.Select(0, txtLeftOffset.Text.Length);

                // Set ErrorProvider to Indicated that the text
                //      box validation failed.
                _leftOffsetErrorProvider.SetError(txtLeftOffset, _errorMessage);

            }

        }

        /// <summary>
        /// Text Boxes - Left Offset - Validated
        /// </summary>
        private void txtLeftOffset_Validated(object sender, EventArgs e)
        {

            // Clear errors
            _leftOffsetErrorProvider.SetError(txtLeftOffset, "");

        }

        /// <summary>
        /// Text Boxes - Right Offset - Validating
        /// </summary>
        private void txtRightOffset_Validating(object sender, CancelEventArgs e)
        {

            string _errorMessage;

            // Same offset validation, for the right offset box.
            if (!FormatOffsetValue(txtRightOffset, out _errorMessage))
            {

                // Cancel the event and select the text
                //      to be corrected by the user
                e.Cancel = true;
                txtRightOffset.Select(0, txtRightOffset.Text.Length);

                // Set ErrorProvider to Indicated that the text
                //      box validation failed.
                _rightOffsetErrorProvider.SetError(txtRightOffset, _errorMessage);

            }

        }

        /// <summary>
        /// Text Boxes - Right Offset - Validated
        /// </summary>
        private void txtRightOffset_Validated(object sender, EventArgs e)
        {

            // Clear errors
            _rightOffsetErrorProvider.SetError(txtRightOffset, "");

        }

        #endregion " Text Boxes "


        /// <summary>
        /// Menu entry that resets the pay item source to the default file.
        /// </summary>
        private void currentPayItemFileToolStripMenuItem_Click(object sender, EventArgs e)
        {

            // The change takes effect on the next Compute Takeoff.
            ResetDefaultPayItemFile();

        }

        /// <summary>
        /// Only _aecMergeFilePath changes; a pay item palette already created keeps the path it was
        /// built with.
        /// </summary>
        private void ResetDefaultPayItemFile()
        {

            _aecMergeFilePath = TakeoffManager.DefaultAecMergeFilePath;

            MessageBox.Show("The Pay Item Data Source has been successfully set to default AECMERGE.xml file." +
                                "\n\n" +
                                "Default Pay Item File Location:" +
                                "\n\n" +
                                TakeoffManager.DefaultAecMergeFilePath,
                                "Reset Pay Item Datasource", MessageBoxButtons.OK, MessageBoxIcon.Information);

        }

        /// <summary>
        /// Menu entry that lets the user pick a different pay item file.
        /// </summary>
        private void legacyPayItemFileToolStripMenuItem_Click(object sender, EventArgs e)
        {

            SelectLegacyPayItemFile();

        }

        /// <summary>
        /// Cancel is the default button, so the user has to choose OK to go on. Cancelling leaves
        /// the current path unchanged.
        /// </summary>
        private void SelectLegacyPayItemFile()
        {

            if (MessageBox.Show("Warning: Loading a legacy AECMERGE.xml file my not be compatible with the current PELTELIN design standards, pay items, and other project delivery requirements." +
                        "\n\n" +
                        "This option is provided to allow users to run quantities on a legacy project using a legacy pay item file (AECMERGE.xml) which has been previously saved in another location." +
                        "\n\n" +
                        "Running quantities against a legacy pay item file is a single session operation. If AutoCAD is closed and reopened or this option is canceled, the Quantity Manager application will revert back to the default pay item file." +
                        "\n\n" +
                        "Note: Please use this option with care and at your own risk as you will not be working with the latest standards or requirements!" +
                        "\n\n" +
                        "Do you still wish to load and run quantities against a legacy pay item file?",
                            "Load Legacy Pay Item File", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == DialogResult.OK)
            {

                // Opens the dialog starting from the current pay item path.
                openFileDialogLegacyPayItemFile.InitialDirectory = _aecMergeFilePath;

                // Only a confirmed file choice replaces the path. Cancelling the dialog keeps the
                // current one, and the new path lasts only as long as this control instance.
                if (openFileDialogLegacyPayItemFile.ShowDialog() == DialogResult.OK)
                {

                    _aecMergeFilePath = openFileDialogLegacyPayItemFile.FileName;

                }

            }

        }
        #endregion " Event Handlers "

    }
}
