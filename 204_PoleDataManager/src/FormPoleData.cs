/*
 * Runs the pole manager window: two grids edit light pole and load center records, and the
 * handlers push those edits back into the active MicroStation model. Each handler reads the grid's
 * DataSource as a List of LightPoleDataObject or LoadCenterDataObject, changes the objects in that
 * list in place, and sets a per-grid dirty flag and Process button state. The Process buttons and
 * the Yes answer in FormClosing are the points where the lists reach the model through
 * PoleDataConnector. Mouse and double-click handlers on row headers look up the drawing element by
 * the ID in the hidden first column to highlight it or zoom to it. Header clicks rebuild the list
 * in a new order and rebind the grid.
 */
using C3DLightPoleData;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;
using System.Reflection;

namespace PoleDataManager
{
    public partial class FormPoleData : Form
    {
        #region Public members
        /// <summary>
        /// Last element highlighted from either grid's row header. Both grids share this field, and
        /// it is never reset to null, so CellMouseLeave and FormClosing unhighlight the most recent
        /// element again each time they run.
        /// </summary>
        internal Element currentSelectedElement = null;
        /// <summary>
        /// Folder handed to the report writers; set once in the constructor.
        /// </summary>
        internal String currentDgnFolder = String.Empty;
        /// <summary>
        /// Dirty flag for the light pole list; set by cell edits, bulk updates and renumbering,
        /// cleared only by a successful Process click, and checked by FormClosing.
        /// </summary>
        internal bool lightPoleDataChanged = false;
        /// <summary>
        /// Dirty flag for the load center list, kept the same way as lightPoleDataChanged.
        /// </summary>
        internal bool loadCenterDataChanged = false;
        /// <summary>
        /// One sort state for the whole light pole grid, not one per column, so each header click
        /// flips the direction whatever column was clicked before.
        /// </summary>
        internal SortOrder lightPoleSortOrder = SortOrder.None;
        /// <summary>
        /// Sort state for the load center grid; toggled the same way as lightPoleSortOrder.
        /// </summary>
        internal SortOrder loadCenterSortOrder = SortOrder.None;
        #endregion

        #region Constructors
        /// <summary>
        /// Create a new version of the form - useable for reentry   
        /// </summary>
        /// <param name="currentDgnFolder">The folder for the current .dgn file</param>
        public FormPoleData(String currentDgnFolder)
        {
            // Builds the controls before any field or property below is touched, since the title
            // and buttons exist only after this call.
            this.InitializeComponent();
            //standard startup - neither data set changed...
            lightPoleDataChanged = false;
            // Both flags start false, so closing the form right after opening it does not ask to
            // save.
            loadCenterDataChanged = false;
            this.Text = "Pole Manager (v" + Assembly.GetExecutingAssembly().GetName().Version.ToString() + ")";
            // Kept for the report buttons, which write into this folder.
            this.currentDgnFolder = currentDgnFolder;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Column Header Sorting
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLightPoleData_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            //sort the column...
            String theColumnHeader = dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderText;
            // The cast needs DataSource to be a List<LightPoleDataObject>; while it still holds
            // the BindingSource set during initialization, the cast throws InvalidCastException.
            List<LightPoleDataObject> theList = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            DataGridViewColumn cell = dataGridViewLightPoleData.Columns[e.ColumnIndex];

            // Starting from None, the first click sorts ascending; after that the direction
            // alternates on every click, e.g. Easting gives ascending, then a click on Northing
            // gives descending.
            ListSortDirection theSortingDirecti = ListSortDirection.Ascending;
            if (lightPoleSortOrder == SortOrder.Ascending)
            {
                theSortingDirecti = ListSortDirection.Descending;
                lightPoleSortOrder = SortOrder.Descending;
            }
            else
            {
                theSortingDirecti = ListSortDirection.Ascending;
                lightPoleSortOrder = SortOrder.Ascending;
            }

            // Sorting returns a new list; an unmatched header returns the same list unchanged, but
            // the grid is still rebound and the glyph still flips.
            theList = SortLightPolesByColumnHeader(theColumnHeader, theList, theSortingDirecti);
            
            //rebind the datagrid
            dataGridViewLightPoleData.DataSource = theList;
            //adjust the sort arrows
            this.dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = lightPoleSortOrder;
        }

        /// <summary>
        /// Sorts collection 
        /// </summary>
        /// <param name="headerText"></param>
        /// <param name="sortedList"></param>
        /// <param name="listSortDirection"></param>
        /// <returns></returns>
        private static List<LightPoleDataObject> SortLightPolesByColumnHeader(String headerText, List<LightPoleDataObject> sortedList,
            ListSortDirection listSortDirection)
        {
            // Matches on the visible header text, so each case must equal a HeaderText value set
            // in InitializeComponent exactly; renaming a header there drops that column out of
            // sorting. Element ID and Maintaining Agency have no case and leave the order as it
            // was.
            switch (headerText)
            {
                // Pole numbers are text, so they go through NaturalStringComparer instead of the
                // default string ordering used for the other text columns.
                case "Pole No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        // OrderBy is a stable sort, so poles with equal keys keep the order they
                        // had before the click.
                        sortedList = sortedList.OrderBy(x => x.poleNumber, new NaturalStringComparer()).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.poleNumber, new NaturalStringComparer()).ToList();
                    }

                    break;

                case "Easting":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.easting).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.easting).ToList();
                    }

                    break;

                case "Northing":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.northing).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.northing).ToList();
                    }

                    break;

                case "Baseline":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.alignment).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.alignment).ToList();
                    }

                    break;

                case "Arm Rise":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.armRise).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.armRise).ToList();
                    }

                    break;

                case "Pay Item":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.payItemNumber).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.payItemNumber).ToList();
                    }

                    break;

                case "Latitude":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.latitude).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.latitude).ToList();
                    }

                    break;

                case "Longitude":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.longitude).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.longitude).ToList();
                    }

                    break;

                case "Station":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.station).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.station).ToList();
                    }

                    break;

                case "Offset":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.offset).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.offset).ToList();
                    }

                    break;

                case "Lumens":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireLumens).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireLumens).ToList();
                    }

                    break;

                case "CCT(K)":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireCCT).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireCCT).ToList();
                    }

                    break;

                case "Foundation":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.foundationType).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.foundationType).ToList();
                    }

                    break;
                case "Arm Length":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.armLength).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.armLength).ToList();
                    }

                    break;
                // In C# this literal is the single-backslash text Make\Model, the same text the
                // designer assigns to that column's header.
                case "Make\\Model":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireMakeModel).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireMakeModel).ToList();
                    }

                    break;

                case "Pole Owner":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.poleOwner).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.poleOwner).ToList();
                    }

                    break;

                case "Luminaire Angle (deg)":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireAngle).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireAngle).ToList();
                    }

                    break;

                case "Luminaire Watts":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireWattage).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireWattage).ToList();
                    }

                    break;

                case "Luminaire Volts":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireVoltage).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireVoltage).ToList();
                    }

                    break;

                case "Qty Luminaires":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.numberOfLuminaires).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.numberOfLuminaires).ToList();
                    }

                    break;

                case "Luminaire Type":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireType).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireType).ToList();
                    }

                    break;

                case "Load Center No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.loadCenterNumber).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.loadCenterNumber).ToList();
                    }

                    break;

                case "Tilt (deg)":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireTilt).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireTilt).ToList();
                    }

                    break;

                case "Pole Type":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.poleType).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.poleType).ToList();
                    }

                    break;

                case "Mount Height":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireMountingHeight).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireMountingHeight).ToList();
                    }

                    break;

                case "IES Distribution Type":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireIESDistributionType).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireIESDistributionType).ToList();
                    }

                    break;

                case "Circuit No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.circuitNumber).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.circuitNumber).ToList();
                    }

                    break;
            }
            // Returns a fresh list for every matched header; the elements are the same object
            // references as in the input list.
            return sortedList;
        }

        /// <summary>
        /// Zoom to selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLightPoleData_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            //only for the row header column
            if (e.ColumnIndex == -1 && e.RowIndex != -1)
            {
                // The row index comes from the event, so it follows the grid's current, possibly
                // sorted, row order.
                DataGridViewRow row = dataGridViewLightPoleData.Rows[e.RowIndex];
                // Cells[0] goes by column index, not display position, so it stays the hidden
                // Element ID column even after the user drags columns around; the cell must hold a
                // value, since ToString on a null value throws.
                string theId = row.Cells[0].Value.ToString();
                ModelReference model = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;
                // long.Parse throws FormatException if the ID text is not a whole number.
                Element theElement = model.GetElementByID(long.Parse(theId));

                // Zooming is handed to ZoomExtents with the element just looked up.
                ZoomExtents(theElement);
            }
        }

        /// <summary>
        /// Process to .dgn
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonProcessLightPoles_Click(object sender, EventArgs e)
        {
            // Sends the whole list, not just the changed rows, so every pole in the grid is
            // written back.
            List<LightPoleDataObject> thelightPoleLightPoleDataObjects = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            PoleDataConnector.PushPoleDataToModel(thelightPoleLightPoleDataObjects);
            // Cleared after the push so FormClosing no longer prompts; an exception from the push
            // leaves the flag and button as they were.
            lightPoleDataChanged = false;
            buttonProcessLightPoles.Enabled = false;
            // Queues the key-in through MicroStation's input queue so fields in the drawing pick
            // up the pushed values.
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin("field update all");
        }

        /// <summary>
        /// Zoom to selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLoadCenter_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            //only for the row header column
            if (e.ColumnIndex == -1 && e.RowIndex != -1)
            {
                // Same lookup as the light pole grid: the ID is read from the first column, here
                // the hidden loadCenterElementId column.
                DataGridViewRow row = dataGridViewLoadCenter.Rows[e.RowIndex];
                string theId = row.Cells[0].Value.ToString();
                ModelReference model = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;
                Element theElement = model.GetElementByID(long.Parse(theId));
                ZoomExtents(theElement);
            }
        }

        /// <summary>
        /// Bulk Update Properties
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void updatePropertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Menu bar entry; the grid's context menu calls the same method.
            updateLightPoles(sender, e);
        }

        /// <summary>
        /// Method to update lightpoles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void updateLightPoles(object sender, EventArgs e)
        {
            //update selected poles
            if (this.dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                // The dialog collects one value and one change flag per property; only properties
                // whose flag is set are copied.
                FormBulkLightPole theFormBulkLightPole = new FormBulkLightPole();
                DialogResult theDialogResult = theFormBulkLightPole.ShowDialog();
                if (DialogResult.OK == theDialogResult)
                {
                    // Set once the dialog returns OK, before any row is touched, so the form
                    // counts as changed even if no change flag was ticked.
                    this.lightPoleDataChanged = true;
                    //get the selected rows
                    DataGridViewSelectedRowCollection theSelectedRows = this.dataGridViewLightPoleData.SelectedRows;
                    // SelectedRows holds only whole selected rows, not single selected cells, so
                    // the user must select by row header for this to run on anything.
                    foreach (DataGridViewRow item in theSelectedRows)
                    {
                        // The as-cast gives null for a row with no bound object, and the
                        // assignments below would then throw.
                        LightPoleDataObject thePoleData = item.DataBoundItem as LightPoleDataObject;
                        //conditionally update the attributes
                        if (theFormBulkLightPole.changePoleNumber) thePoleData.poleNumber = theFormBulkLightPole.poleNumber;
                        // Dialog field names differ from data object names in several places
                        // (numberLuminaires to numberOfLuminaires, iESDistribution to
                        // luminaireIESDistributionType), so a new property needs both its flag and
                        // value checked here by hand.
                        if (theFormBulkLightPole.changePoleOwner) thePoleData.poleOwner = theFormBulkLightPole.poleOwner;
                        if (theFormBulkLightPole.changeAlignment) thePoleData.alignment = theFormBulkLightPole.alignment;
                        if (theFormBulkLightPole.changeMaintainigAgency) thePoleData.maintainingAgency = theFormBulkLightPole.maintainingAgency;
                        if (theFormBulkLightPole.changePoleType) thePoleData.poleType = theFormBulkLightPole.poleType;
                        if (theFormBulkLightPole.changeFoundationType) thePoleData.foundationType = theFormBulkLightPole.foundationType;
                        if (theFormBulkLightPole.changeArmLength) thePoleData.armLength = theFormBulkLightPole.armLength;
                        if (theFormBulkLightPole.changeLuminaireAngle) thePoleData.luminaireAngle = theFormBulkLightPole.luminaireAngle;
                        if (theFormBulkLightPole.changeNumberLuminaires) thePoleData.numberOfLuminaires = theFormBulkLightPole.numberLuminaires;
                        if (theFormBulkLightPole.changeLuminaireType) thePoleData.luminaireType = theFormBulkLightPole.luminaireType;
                        if (theFormBulkLightPole.changeLuminaireMakeModel) thePoleData.luminaireMakeModel = theFormBulkLightPole.luminaireMakeModel;
                        if (theFormBulkLightPole.changeLuminaireLumens) thePoleData.luminaireLumens = theFormBulkLightPole.luminaireLumens;
                        if (theFormBulkLightPole.changeIESDistribution) thePoleData.luminaireIESDistributionType = theFormBulkLightPole.iESDistribution;
                        if (theFormBulkLightPole.changeLuminaireCCT) thePoleData.luminaireCCT = theFormBulkLightPole.luminaireCCT;
                        if (theFormBulkLightPole.changeMountingHeight) thePoleData.luminaireMountingHeight = theFormBulkLightPole.mountingHeight;
                        if (theFormBulkLightPole.changeLuminaireTilt) thePoleData.luminaireTilt = theFormBulkLightPole.luminaireTilt;
                        if (theFormBulkLightPole.changeLuminaireWattage) thePoleData.luminaireWattage = theFormBulkLightPole.luminaireWattage;
                        if (theFormBulkLightPole.changeLuminaireVoltage) thePoleData.luminaireVoltage = theFormBulkLightPole.luminaireVoltage;
                        if (theFormBulkLightPole.changeLoadCenterNumber) thePoleData.loadCenterNumber = theFormBulkLightPole.luminaireLoadCenterNumber;
                        if (theFormBulkLightPole.changeCircuitNumber) thePoleData.circuitNumber = theFormBulkLightPole.luminaireCircuitNumber;
                        if (theFormBulkLightPole.changePayitemNumber) thePoleData.payItemNumber = theFormBulkLightPole.payitemNumber;
                        if (theFormBulkLightPole.changeArmRise) thePoleData.armRise = theFormBulkLightPole.armRise;
                    }
                    // Values were set on the objects directly, not through the grid, so
                    // CellValueChanged does not fire; repainting shows the new values.
                    this.Refresh();
                    // Enabled here because the cell-change handler that normally does this was
                    // bypassed.
                    buttonProcessLightPoles.Enabled = true; //data has changed
                }
            }
            else
            {
                // Reached when no full row is selected; no dialog is shown.
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }

        /// <summary>
        /// Method to renumber lightpoles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void renumberLightPolesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            renumberLightPoles(sender, e);
        }

        /// <summary>
        /// Method to renumber lightpoles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void renumberLightPoles(object sender, EventArgs e)
        {
            // Same whole-row selection rule as the bulk update.
            if (this.dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                //get the number from the form
                FormPoleRenumber theFormPoleRenumber = new FormPoleRenumber();
                // Cancelling the dialog changes nothing and leaves the dirty flag as it was.
                if (theFormPoleRenumber.ShowDialog() == DialogResult.OK)
                {
                    // Set on OK even before numbering, matching updateLightPoles.
                    this.lightPoleDataChanged = true;
                    //renumber the selected poles
                    //get selected rows - this preserves the selct order - that's important
                    IEnumerable<DataGridViewRow> theDataGridViewRows = Helper.GetSelectedRows(this.dataGridViewLightPoleData);

                    int startNumber = 1;
                    int currentNumber = 0;
                    // Empty or non-numeric start text falls back to 1.
                    if (!int.TryParse(theFormPoleRenumber.textBoxStartNumber.Text, out startNumber)) startNumber = 1;
                    int increment = 1;
                    // Non-numeric increment falls back to 1; zero or negative values are accepted,
                    // so an increment of 0 gives every row the same number and -3 from 10 gives
                    // 10, 7, 4.
                    if (!int.TryParse(theFormPoleRenumber.textBoxIncrement.Text, out increment)) increment = 1;
                    bool firstNumber = false;
                    string prefix = string.Empty;
                    // The prefix is copied as typed, with no trimming, so leading or trailing
                    // spaces become part of every pole number.
                    if (!string.IsNullOrEmpty(theFormPoleRenumber.textBoxPoleNumberPrefix.Text))
                    {
                        prefix = theFormPoleRenumber.textBoxPoleNumberPrefix.Text;
                    }
                    //get the selected rows
                    foreach (DataGridViewRow row in theDataGridViewRows)
                    {
                        LightPoleDataObject thePoleData = row.DataBoundItem as LightPoleDataObject;
                        // The first row gets the start value and each later row adds the
                        // increment: start 5, increment 2, prefix "LP-" over three rows gives
                        // LP-5, LP-7, LP-9.
                        if (!firstNumber)
                        {
                            currentNumber = startNumber;
                            firstNumber = true;
                        }
                        else
                        {
                            currentNumber += increment;
                        }
                        // The whole pole number is replaced; any old number or prefix is
                        // discarded.
                        thePoleData.poleNumber = prefix + currentNumber.ToString();
                    }
                    // Repaint for the same reason as in updateLightPoles: the objects were changed
                    // outside the grid.
                    this.Refresh();
                    buttonProcessLightPoles.Enabled = true; //data has changed
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }

        /// <summary>
        /// Method to Change Load Center numbers for light poles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void changeLoadCenterNumbersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            //method to renumber load centers
            renumberLoadCenters(sender, e);
        }

        /// <summary>
        /// Numbers the selected load center rows in sequence; it reuses the pole renumber dialog
        /// but ignores its prefix box, so load center numbers are plain integers.
        /// </summary>
        private void renumberLoadCenters(object sender, EventArgs e)
        {
            //method to renumber load centers
            if (this.dataGridViewLoadCenter.SelectedRows.Count > 0)
            {
                //get the number from the form
                FormPoleRenumber theFormPoleRenumber = new FormPoleRenumber();
                // Nothing changes unless the dialog returns OK.
                if (theFormPoleRenumber.ShowDialog() == DialogResult.OK)
                {
                    // Marks the load center list dirty so closing asks to save.
                    this.loadCenterDataChanged = true;
                    //renumber the selected load centers
                    //get selected rows - this preserves the selct order - that's important
                    IEnumerable<DataGridViewRow> theDataGridViewRows = Helper.GetSelectedRows(this.dataGridViewLoadCenter);

                    int startNumber = 1;
                    int currentNumber = 0;
                    // Same fallbacks as for poles: bad start gives 1, bad increment gives 1.
                    if (!int.TryParse(theFormPoleRenumber.textBoxStartNumber.Text, out startNumber)) startNumber = 1;
                    int increment = 1;
                    if (!int.TryParse(theFormPoleRenumber.textBoxIncrement.Text, out increment)) increment = 1;
                    bool firstNumber = false;
                    //get the selected rows
                    foreach (DataGridViewRow row in theDataGridViewRows)
                    {
                        // Null for a row with no bound object, which would make the assignment
                        // below throw.
                        LoadCenterDataObject thePoleData = row.DataBoundItem as LoadCenterDataObject;
                        if (!firstNumber)
                        {
                            currentNumber = startNumber;
                            firstNumber = true;
                        }
                        else
                        {
                            currentNumber += increment;
                        }
                        // Start 1, increment 1 over three rows gives "1", "2", "3".
                        thePoleData.loadCenterNumber = currentNumber.ToString();
                    }
                    this.Refresh();
                    buttonProcessLoadCenters.Enabled = true; //data has changed
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }
        /// <summary>
        /// Process load centers to .dgn
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonProcessLoadCenters_Click(object sender, EventArgs e)
        {
            // Needs DataSource to be a List<LoadCenterDataObject>, as in the other handlers, and
            // writes every load center in it.
            List<LoadCenterDataObject> theLoadCenterDataObjects = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            PoleDataConnector.PushLoadCenterDataToModel(theLoadCenterDataObjects);
            // Cleared only after the push returns, keeping the flag and button in step.
            loadCenterDataChanged = false;
            buttonProcessLoadCenters.Enabled = false;
            // Same field refresh key-in as for light poles.
            Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.CadInputQueue.SendKeyin("field update all");
        }

        /// <summary>
        /// Update light poles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void updateLightPolePropertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Context menu entry; the menu bar entry calls the same method.
            updateLightPoles(sender, e);
        }

        /// <summary>
        /// Renumber load centers
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void renumberLoadCentersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Context menu entry; the Load Center menu bar entry calls the same method.
            renumberLoadCenters(sender, e);
        }

        /// <summary>
        /// Renumber light poles
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void renumberLightPolesToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            // Context menu twin of the menu bar Renumber Light Poles entry.
            renumberLightPoles(sender, e);
        }

        /// <summary>
        /// Create light pole report
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonCreateLightPoleReport_Click(object sender, EventArgs e)
        {
            // Reports the list in its current grid order, including any sort, whether or not
            // changes have been pushed.
            List<LightPoleDataObject> theLightPoleDataObjects = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            // The report writer gets the folder stored by the constructor.
            LightPoleDataObject.WriteLightPoleDataReport(theLightPoleDataObjects, this.currentDgnFolder);
        }

        /// <summary>
        /// Create load center report
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonCreateLoadCenterReport_Click(object sender, EventArgs e)
        {
            // Same as the light pole report: current list order, saved or not.
            List<LoadCenterDataObject> theLoadCenterObjects = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            LoadCenterDataObject.WriteLoadCenterDataReport(theLoadCenterObjects, this.currentDgnFolder);
        }

        /// <summary>
        /// Light pole dirty datacell
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLightPoleData_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Any committed cell edit marks the list dirty and allows Process; edits do not reach
            // the model until Process runs.
            lightPoleDataChanged = true;
            buttonProcessLightPoles.Enabled = true;
        }

        /// <summary>
        /// Load center dirty datacell
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLoadCenter_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Load center equivalent of the light pole dirty marker.
            loadCenterDataChanged = true;
            buttonProcessLoadCenters.Enabled = true;
        }

        /// <summary>
        /// Highlights the drawing element for a row while the mouse is over its row header.
        /// </summary>
        private void dataGridViewLightPoleData_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Column -1 is the row header and row -1 is the column header row, so only row-header
            // cells of data rows react.
            if (e.ColumnIndex == -1 && e.RowIndex != -1)
            {
                //highlight the pole
                DataGridViewRow row = dataGridViewLightPoleData.Rows[e.RowIndex];
                // Same Cells[0] ID lookup as the double-click handler, with the same need for a
                // numeric, non-null value.
                string theId = row.Cells[0].Value.ToString();
                ModelReference model = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;
                Element theElement = model.GetElementByID(long.Parse(theId));
                // Redraw is needed after changing the highlight flag for the view to show it.
                theElement.IsHighlighted = true;
                theElement.Redraw(MsdDrawingMode.Normal);
                // Remembered so the leave handler and FormClosing can undo the highlight.
                currentSelectedElement = theElement;
            }
        }

        /// <summary>
        /// de-Highlight the last element
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLightPoleData_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            // Runs for every cell the mouse leaves, not just row headers, so it may unhighlight
            // the same element many times.
            if (currentSelectedElement != null)
            {
                // The field keeps its value afterwards.
                currentSelectedElement.IsHighlighted = false;
                currentSelectedElement.Redraw(MsdDrawingMode.Normal); ;
            }
        }

        /// <summary>
        /// Load center twin of the light pole row-header highlight, sharing currentSelectedElement
        /// with it.
        /// </summary>
        private void dataGridViewLoadCenter_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == -1 && e.RowIndex != -1)
            {
                //highlight the load center
                DataGridViewRow row = dataGridViewLoadCenter.Rows[e.RowIndex];
                string theId = row.Cells[0].Value.ToString();
                ModelReference model = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference;
                Element theElement = model.GetElementByID(long.Parse(theId));
                // Highlight, then redraw, so the change shows in the view.
                theElement.IsHighlighted = true;
                theElement.Redraw(MsdDrawingMode.Normal);
                // Overwrites any element remembered from the light pole grid.
                currentSelectedElement = theElement;
            }
        }

        /// <summary>
        /// de-Highlight the last element
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dataGridViewLoadCenter_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            // Unhighlights whichever element was stored last, even if it came from the other grid.
            if (currentSelectedElement != null)
            {
                currentSelectedElement.IsHighlighted = false;
                currentSelectedElement.Redraw(MsdDrawingMode.Normal); ;
            }
        }

        /// <summary>
        /// Sorts the load center grid by the clicked header, flipping one shared direction per
        /// click as the light pole grid does.
        /// </summary>
        private void dataGridViewLoadCenter_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
           //sort the column...
            String theColumnHeader = dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderText;
            // Like the light pole handler, this cast needs DataSource to be a
            // List<LoadCenterDataObject>.
            List<LoadCenterDataObject> theList = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            DataGridViewColumn cell = dataGridViewLoadCenter.Columns[e.ColumnIndex];

            ListSortDirection theSortingDirecti = ListSortDirection.Ascending;
            // None or Descending leads to ascending; Ascending leads to descending.
            if (loadCenterSortOrder == SortOrder.Ascending)
            {
                theSortingDirecti = ListSortDirection.Descending;
                loadCenterSortOrder = SortOrder.Descending;
            }
            else
            {
                theSortingDirecti = ListSortDirection.Ascending;
                loadCenterSortOrder = SortOrder.Ascending;
            }

            // Headers without a case (Element ID) return the list unchanged.
            theList = SortLoadCentersByColumnHeader(theColumnHeader, theList, theSortingDirecti);

            //rebind the datagrid
            dataGridViewLoadCenter.DataSource = theList;
            //adjust the sort arrows
            this.dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = loadCenterSortOrder;
        }

        /// <summary>
        /// Returns a re-ordered copy of the load center list for a matched header, or the input
        /// list for any other header text.
        /// </summary>
        private static List<LoadCenterDataObject> SortLoadCentersByColumnHeader
            (string headerText, List<LoadCenterDataObject> sortedList, ListSortDirection listSortDirection)
        {
            // Case labels must match the load center column HeaderText values exactly.
            switch (headerText)
            {
                case "Easting":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.easting).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.easting).ToList();
                    }

                    break;

                case "Station":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.station).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.station).ToList();
                    }

                    break;

                case "Northing":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.northing).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.northing).ToList();
                    }

                    break;

                case "Baseline":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.alignment).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.alignment).ToList();
                    }

                    break;                

                case "Pay Item":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.payItemNumber).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.payItemNumber).ToList();
                    }

                    break;

                case "Latitude":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.latitude).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.latitude).ToList();
                    }

                    break;

                // Load center numbers are text, so they use NaturalStringComparer instead of the
                // default ordering.
                case "Load Center No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        // Stable ordering keeps equal numbers in their previous relative order.
                        sortedList = sortedList.OrderBy(x => x.loadCenterNumber, new NaturalStringComparer()).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.loadCenterNumber, new NaturalStringComparer()).ToList();
                    }

                    break;

                case "Offset":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.offset).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.offset).ToList();
                    }

                    break;

                case "Longitude":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.longitude).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.longitude).ToList();
                    }

                    break;
            }
            // Same return rule as the light pole sort: new list on a match, same list otherwise.
            return sortedList;
        }

        /// <summary>
        /// Labels every pole in the current list; Labeler gets the whole list, not just selected
        /// rows.
        /// </summary>
        private void buttonLabelLightPoles_Click(object sender, EventArgs e)
        {
            //label poles
            List<LightPoleDataObject> thePoles = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            // Uses the in-memory values, so edits not yet pushed with Process are labeled too.
            Labeler.LabelLightPoles(thePoles);
        }

        /// <summary>
        /// Load center counterpart of the pole labeling button.
        /// </summary>
        private void buttonLabelLoadCenters_Click(object sender, EventArgs e)
        {
            //label load centers
            List<LoadCenterDataObject> theLoadCenters = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            // Whole list, in-memory values, as for poles.
            Labeler.LabelLoadCenters(theLoadCenters);
        }

        /// <summary>
        /// Pop up if changes not saved...
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormPoleData_FormClosing(object sender, FormClosingEventArgs e)
        {
            //checking for dirty dialog...
            if (lightPoleDataChanged || loadCenterDataChanged)
            {
                // One prompt covers both grids; Yes saves both, No closes without saving, Cancel
                // keeps the form open.
                var result = MessageBox.Show("You have unsaved light pole and\\or load center changes" +"\r\nWould you like to save changes?",
                                     "Save Changes",
                                     MessageBoxButtons.YesNoCancel);

                // Both lists are pushed on Yes, even if only one was changed.
                if (result == DialogResult.Yes)
                {
                    // Same cast rule as the Process buttons; the form closes after this unless an
                    // exception escapes.
                    List<LightPoleDataObject> theLightPoleDataObjects = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
                    PoleDataConnector.PushPoleDataToModel(theLightPoleDataObjects);
                    List<LoadCenterDataObject> theLoadCenterDataObjects = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
                    // Unlike the Process buttons, no field update key-in is queued here.
                    PoleDataConnector.PushLoadCenterDataToModel(theLoadCenterDataObjects);
                }
                else if (result == DialogResult.Cancel)
                {
                    // Stops the close; the dirty flags stay set so the next close asks again.
                    e.Cancel = true;
                }
            }

            //de-highlight any selected element
            if (currentSelectedElement != null)
            {
                // Runs on every close attempt, including a cancelled one, so the last hovered
                // element is unhighlighted either way.
                currentSelectedElement.IsHighlighted = false;
                currentSelectedElement.Redraw(MsdDrawingMode.Normal); ;
            }
        }
        #endregion
    }
}
