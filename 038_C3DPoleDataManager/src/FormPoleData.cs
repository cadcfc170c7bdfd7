/*
 * Binds light pole and load center records to two grids and lets the user edit, renumber, sort,
 * save, report on and locate them in the drawing. Cell edits, bulk updates and renumbering set a
 * per-grid changed flag and enable that grid's Process/Save button. Saving, closing and reporting
 * cast each grid's DataSource back to a List of LightPoleDataObject or LoadCenterDataObject, so
 * every path that replaces DataSource has to keep assigning such a list; the header-click sort
 * does so by rebinding the ToList result. Double-clicking or hovering a row turns the hidden
 * first-column id text into an AutoCAD ObjectId, opens that entity under a document lock and
 * highlights it. Double-clicking also zooms the current view to the entity's bounds.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices.Filters;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using C3DLightPoleData;
using LoadCenters;
using PoleDataManager;

namespace C3DPoleDataManager
{
    public partial class FormPoleData : Form
    {
        internal DBObject currentSelectedObject5 = null;
        /// <summary>
        /// Starts empty; it is passed as the folder argument to both report writers, so it must
        /// hold the target folder before either report button is used.
        /// </summary>
        internal string currentDgnFolder = String.Empty;
        /// <summary>
        /// Set true by cell edits, bulk property updates and renumbering; FormPoleData_FormClosing
        /// reads both flags to decide whether to offer a save.
        /// </summary>
        internal bool lightPoleDataChanged = false;
        internal bool loadCenterDataChanged = false;

        /// <summary>
        /// Direction of the last header-click sort, kept per grid but shared by all columns of that
        /// grid, so the next click on any column of the same grid sorts the other way.
        /// </summary>
        internal SortOrder lightPoleSortOrder = SortOrder.None;
        internal SortOrder loadCenterSortOrder = SortOrder.None;
        /// <summary>
        /// Both changed flags are cleared after InitializeComponent, so the form opens with no
        /// pending-save state.
        /// </summary>
        public FormPoleData()
        {
            InitializeComponent();
            lightPoleDataChanged = false;
            loadCenterDataChanged = false;
            // Appends the executing assembly's version in its four-part major.minor.build.revision
            // form to the window title, replacing the designer's "Pole Manager" text.
            this.Text = "Pole Manager (v" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() + ")";
            
        }
        /// <summary>
        /// Hands the whole bound list, edited or not, to
        /// PoleDataConnector.PushLightPoleDataToModel; the cast expects DataSource to be a List of
        /// LightPoleDataObject and throws otherwise.
        /// </summary>
        private void buttonProcessLightPoles_Click(object sender, EventArgs e)
        {
            List<LightPoleDataObject> lightPoleDataObjects = (List<LightPoleDataObject>)this.dataGridViewLightPoleData.DataSource;
            PoleDataConnector.PushLightPoleDataToModel(lightPoleDataObjects);
        }

        /// <summary>
        /// Same as the light pole save, but for the load center grid and
        /// PoleDataConnector.PushLoadCenterDataToModel.
        /// </summary>
        private void buttonProcessLoadCenters_Click(object sender, EventArgs e)
        {
            List<LoadCenterDataObject> loadCenterObjects = (List<LoadCenterDataObject>)this.dataGridViewLoadCenter.DataSource;
            PoleDataConnector.PushLoadCenterDataToModel(loadCenterObjects);
        }

        /// <summary>
        /// Fires for edits made in grid cells; changes made straight to the bound objects by the
        /// bulk-update and renumber paths bypass it, which is why those paths set the flag
        /// themselves.
        /// </summary>
        private void dataGridViewLightPoleData_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            lightPoleDataChanged = true;
            buttonProcessLightPoles.Enabled = true;
        }
        private void dataGridViewLoadCenter_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            loadCenterDataChanged = true;
            buttonProcessLoadCenters.Enabled = true;
        }
        /// <summary>
        /// The form is never kept open here: e.Cancel is not touched, so both Yes and No let it
        /// close, and No discards the edits.
        /// </summary>
        private void FormPoleData_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (lightPoleDataChanged || loadCenterDataChanged)
            {
                // A single prompt covers both grids whichever flag is set.
                DialogResult dialogResult = MessageBox.Show("You have unsaved light pole and\\or load center changes\r\nWould you like to save changes?", "Save Changes", MessageBoxButtons.YesNo);
                // On Yes both lists are pushed, even if only one of the two flags was set.
                if (dialogResult == DialogResult.Yes)
                {
                    //save data to the model
                    //push light pole data to the model
                    List<LightPoleDataObject> lightPoleDataObjects = (List<LightPoleDataObject>)this.dataGridViewLightPoleData.DataSource;
                    PoleDataConnector.PushLightPoleDataToModel(lightPoleDataObjects);
                    //push load center data to the model
                    List<LoadCenterDataObject> loadCenterObjects = (List<LoadCenterDataObject>)this.dataGridViewLoadCenter.DataSource;
                    PoleDataConnector.PushLoadCenterDataToModel(loadCenterObjects);
                }
            }
        }

        private void updateLightPolePropertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            updateLightPoles(sender, e);            
        }
        /// <summary>
        /// Shared by the main menu item and the grid's context menu item. It opens
        /// FormBulkLightPole modally and copies each value the user chose to change into every
        /// selected row's bound object.
        /// </summary>
        private void updateLightPoles(object sender, EventArgs e)
        {
            // With no selected rows the dialog is never opened and a message is shown instead.
            if (this.dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                FormBulkLightPole formBulkLightPole = new FormBulkLightPole();
                // Any result other than OK leaves the data and the changed flag untouched.
                if (DialogResult.OK == formBulkLightPole.ShowDialog())
                {
                    DataGridViewSelectedRowCollection selectedRow = this.dataGridViewLightPoleData.SelectedRows;
                    foreach (DataGridViewRow row in selectedRow)
                    {
                        // DataBoundItem is the object held in the bound list, so setting its
                        // fields changes the data that the save and report paths read.
                        LightPoleDataObject lightPoleDataObject = row.DataBoundItem as LightPoleDataObject;
                        // Each change flag on the dialog gates exactly one field. For example,
                        // with only changeArmLength set and armLength 8, every selected pole gets
                        // armLength 8 and all its other fields stay as they were.
                        if (formBulkLightPole.changePoleNumber) lightPoleDataObject.poleNumber = formBulkLightPole.poleNumber;
                        if (formBulkLightPole.changePoleOwner) lightPoleDataObject.poleOwner = formBulkLightPole.poleOwner;
                        if (formBulkLightPole.changeAlignment) lightPoleDataObject.alignment = formBulkLightPole.alignment;
                        if (formBulkLightPole.changeMaintainigAgency) lightPoleDataObject.maintainingAgency = formBulkLightPole.maintainingAgency;
                        if (formBulkLightPole.changePoleType) lightPoleDataObject.poleType = formBulkLightPole.poleType;
                        if (formBulkLightPole.changeFoundationType) lightPoleDataObject.foundationType = formBulkLightPole.foundationType;
                        if (formBulkLightPole.changeArmLength) lightPoleDataObject.armLength = formBulkLightPole.armLength;
                        if (formBulkLightPole.changeNumberLuminaires) lightPoleDataObject.numberOfLuminaires = formBulkLightPole.numberLuminaires;
                        if (formBulkLightPole.changeLuminaireType) lightPoleDataObject.luminaireType = formBulkLightPole.luminaireType;
                        if (formBulkLightPole.changeLuminaireMakeModel) lightPoleDataObject.luminaireMakeModel = formBulkLightPole.luminaireMakeModel;
                        if (formBulkLightPole.changeLuminaireLumens) lightPoleDataObject.luminaireLumens = formBulkLightPole.luminaireLumens;
                        if (formBulkLightPole.changeIESDistribution) lightPoleDataObject.luminaireIESDistributionType = formBulkLightPole.iESDistribution;
                        if (formBulkLightPole.changeLuminaireCCT) lightPoleDataObject.luminaireCCT = formBulkLightPole.luminaireCCT;
                        if (formBulkLightPole.changeMountingHeight) lightPoleDataObject.luminaireMountingHeight = formBulkLightPole.mountingHeight;
                        if (formBulkLightPole.changeLuminaireTilt) lightPoleDataObject.luminaireTilt = formBulkLightPole.luminaireTilt;
                        if (formBulkLightPole.changeLuminaireWattage) lightPoleDataObject.luminaireWattage = formBulkLightPole.luminaireWattage;
                        if (formBulkLightPole.changeLuminaireVoltage) lightPoleDataObject.luminaireVoltage = formBulkLightPole.luminaireVoltage;
                        if (formBulkLightPole.changeLoadCenterNumber) lightPoleDataObject.loadCenterNumber = formBulkLightPole.luminaireLoadCenterNumber;
                        if (formBulkLightPole.changeCircuitNumber) lightPoleDataObject.circuitNumber = formBulkLightPole.luminaireCircuitNumber;
                        if (formBulkLightPole.changePayitemNumber) lightPoleDataObject.payItemNumber = formBulkLightPole.payitemNumber;
                        if (formBulkLightPole.changeArmRise) lightPoleDataObject.armRise = formBulkLightPole.armRise;
                    }
                    // Refresh repaints the grid from the edited objects. lightPoleDataChanged is
                    // set here, since the edits bypass CellValueChanged.
                    lightPoleDataChanged = true;
                    Refresh();
                    this.buttonProcessLightPoles.Enabled = true;
                }
            }

            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }

        private void renumberLightPolesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            renumberLightPoles(sender, e);
        }
        /// <summary>
        /// Shared by the main menu and context menu renumber items. It writes prefix plus a running
        /// number into poleNumber of each selected row.
        /// </summary>
        private void renumberLightPoles(object sender, EventArgs e)
        {
            if (this.dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                FormPoleRenumber formPoleRenumber = new FormPoleRenumber();
                if (formPoleRenumber.ShowDialog() == DialogResult.OK)
                {
                    // Numbers are handed out in the order Helper.GetSelectedRows yields the rows,
                    // so that order decides which pole gets the start number.
                    IEnumerable<DataGridViewRow> selectedRows = Helper.GetSelectedRows(dataGridViewLightPoleData);
                    int startNumber = 1;
                    int currentNumber = 0;
                    // If the text does not parse, TryParse writes 0 into its out variable,
                    // replacing the 1 set above; a blank start box therefore numbers from 0, and a
                    // blank increment box gives every row the same number.
                    int.TryParse(formPoleRenumber.textBoxStartNumber.Text, out startNumber);
                    int increment = 1;
                    int.TryParse(formPoleRenumber.textBoxIncrement.Text, out increment);
                    bool firstNumber = false;
                    string poleNumberPrefix = string.Empty;
                    // An empty prefix box leaves the prefix as the empty string, so numbers are
                    // written bare.
                    if (!string.IsNullOrEmpty(formPoleRenumber.textBoxPoleNumberPrefix.Text))
                    {
                        poleNumberPrefix = formPoleRenumber.textBoxPoleNumberPrefix.Text;
                    }
                    foreach (DataGridViewRow selectedRow in selectedRows)
                    {
                        LightPoleDataObject lightPoleDataObject = selectedRow.DataBoundItem as LightPoleDataObject;
                        // The first row gets the start number and each later row adds the
                        // increment to the previous value.
                        if (!firstNumber)
                        {
                            currentNumber = startNumber;
                            firstNumber = true;
                        }
                        else
                        {
                            currentNumber = currentNumber + increment;
                        }

                        // Example: prefix "LP", start 10, increment 5 and three selected rows give
                        // LP10, LP15 and LP20.
                        lightPoleDataObject.poleNumber = poleNumberPrefix + currentNumber.ToString();
                    }
                    // The objects were changed directly, not through grid cells, so
                    // CellValueChanged does not fire and lightPoleDataChanged is set here.
                    // Refresh repaints so the grid shows the new values.
                    lightPoleDataChanged = true;
                    Refresh();
                    this.buttonProcessLightPoles.Enabled = true;
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }

        private void renumberLoadCentersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            renumberLoadCenters(sender, e);
        }
        /// <summary>
        /// Same numbering scheme as renumberLightPoles, applied to loadCenterNumber of the selected
        /// load center rows; the prefix is read from the dialog's textBoxPoleNumberPrefix.
        /// </summary>
        private void renumberLoadCenters(object sender, EventArgs e)
        {
            if (this.dataGridViewLoadCenter.SelectedRows.Count > 0)
            {
                FormPoleRenumber formPoleRenumber = new FormPoleRenumber();
                if (formPoleRenumber.ShowDialog() == DialogResult.OK)
                {
                    IEnumerable<DataGridViewRow> selectedRows = Helper.GetSelectedRows(this.dataGridViewLoadCenter);
                    int startNumber = 1;
                    int currentNumber = 0;
                    int.TryParse(formPoleRenumber.textBoxStartNumber.Text, out startNumber);
                    int increment = 1;
                    int.TryParse(formPoleRenumber.textBoxIncrement.Text, out increment);
                    bool firstNumber = false;
                    string loadCenterNumberPrefix = string.Empty;
                    if (!string.IsNullOrEmpty(formPoleRenumber.textBoxPoleNumberPrefix.Text))
                    {
                        loadCenterNumberPrefix = formPoleRenumber.textBoxPoleNumberPrefix.Text;
                    }
                    foreach (DataGridViewRow selectedRow in selectedRows)
                    {
                        LoadCenterDataObject loadCenterDataObject = selectedRow.DataBoundItem as LoadCenterDataObject;
                        if (!firstNumber)
                        {
                            currentNumber = startNumber;
                            firstNumber = true;
                        }
                        else
                        {
                            currentNumber = currentNumber + increment;
                        }

                        loadCenterDataObject.loadCenterNumber = loadCenterNumberPrefix + currentNumber.ToString();
                    }
                    // As with the light poles, loadCenterDataChanged is set here and the
                    // save button is enabled.
                    loadCenterDataChanged = true;
                    Refresh();
                    this.buttonProcessLoadCenters.Enabled = true;
                }
            }
            else
            {
                MessageBox.Show("No rows are selected to process");
            }
        }

        /// <summary>
        /// Sorts the light pole list in memory by the clicked column and rebinds the grid to the
        /// sorted list.
        /// </summary>
        private void dataGridViewLightPoleData_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            string headerText = this.dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderText;
            List<LightPoleDataObject> lightPoleDataObjects = (List<LightPoleDataObject>)this.dataGridViewLightPoleData.DataSource;
            DataGridViewColumn newColumn = this.dataGridViewLightPoleData.Columns[e.ColumnIndex];
            ListSortDirection direction = ListSortDirection.Ascending;
            // Ascending switches to descending; None or Descending switches to ascending. Because
            // the state is shared across columns, clicking Easting then Northing sorts Easting
            // ascending and then Northing descending.
            if (this.lightPoleSortOrder == SortOrder.Ascending)
            {
                direction = ListSortDirection.Descending;
                lightPoleSortOrder = SortOrder.Descending;
            }
            else
            {
                direction = ListSortDirection.Ascending;
                lightPoleSortOrder = SortOrder.Ascending;
            }

            // Only the order changes: ToList creates a new list holding the same object
            // references, so edits already made to those objects carry over.
            lightPoleDataObjects = SortLightPolesByColumnHeader(headerText, lightPoleDataObjects, direction);
            // Assigning a List keeps the List cast in the save, close and report handlers valid.
            this.dataGridViewLightPoleData.DataSource = lightPoleDataObjects;
            // The glyph is set on the clicked column after rebinding, whether or not its header
            // text matched a case in the sort switch.
            this.dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = this.lightPoleSortOrder;

        }

        /// <summary>
        /// Returns a new list ordered by the property that belongs to the given header text, or the
        /// input list unchanged when the header text matches no case.
        /// </summary>
        private static List<LightPoleDataObject> SortLightPolesByColumnHeader
            (string headerText, List<LightPoleDataObject> sortedList, ListSortDirection listSortDirection)
        {
            // Cases match on the display HeaderText values set in the designer, not on
            // DataPropertyName, so renaming a header in the designer needs the matching case
            // renamed too.
            switch (headerText)
            {
                // The pole number column is ordered with PoleDataManager.NaturalStringComparer.
                case "Pole No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.poleNumber, new PoleDataManager.NaturalStringComparer()).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.poleNumber, new PoleDataManager.NaturalStringComparer()).ToList();
                    }
                    break;
                // Each remaining case uses the default comparer of its property type; OrderBy and
                // OrderByDescending are stable, so rows with equal keys keep their current
                // relative order.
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
                // The C# literal "Make\\ Model" is the text Make, a backslash, a space and Model,
                // the same value as the designer's HeaderText for this column.
                case "Make\\ Model":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireMakeModel).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireMakeModel).ToList();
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
                case "CCT (K)":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.luminaireCCT).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.luminaireCCT).ToList();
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
            }
            // Any header that matched no case reaches this point with the list untouched, but the
            // caller still rebinds it and flips the sort glyph.
            return sortedList;
        }


        /// <summary>
        /// Writes a report of every row currently bound to the light pole grid, in its current sort
        /// order, into currentDgnFolder.
        /// </summary>
        private void buttonCreateLightPoleReport_Click(object sender, EventArgs e)
        {
            List<LightPoleDataObject> lightPoleDataObjects = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            LightPoleDataObject.WriteLightPoleDataReport(lightPoleDataObjects, currentDgnFolder);
        }

        /// <summary>
        /// Same as the light pole report, for the load center grid via
        /// LoadCenterDataObject.WriteLoadCenterDataReport.
        /// </summary>
        private void buttonCreateLoadCenterReport_Click(object sender, EventArgs e)
        {
            List<LoadCenterDataObject> loadCenterDataObjects = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            LoadCenterDataObject.WriteLoadCenterDataReport(loadCenterDataObjects, currentDgnFolder);
        }

        private void toolStripMenuItemUpdateLightPoleData_Click(object sender, EventArgs e)
        {
            updateLightPoles(sender, e);
        }

        private void renumberLightPolesToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            renumberLightPoles(sender, e);
        }

        private void renumberLoadCentersToolStrip_Click(object sender, EventArgs e)
        {
            renumberLoadCenters(sender, e);
        }

        /// <summary>
        /// Mirrors the light pole header-click sort, using loadCenterSortOrder and
        /// SortLoadCentersByColumnHeader.
        /// </summary>
        private void dataGridViewLoadCenter_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            string headerText = this.dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderText;
            List<LoadCenterDataObject> loadCenterDataObjects = (List<LoadCenterDataObject>)this.dataGridViewLoadCenter.DataSource;
            DataGridViewColumn newColumn = this.dataGridViewLoadCenter.Columns[e.ColumnIndex];
            ListSortDirection direction = ListSortDirection.Ascending;
            if (this.loadCenterSortOrder == SortOrder.Ascending)
            {
                direction = ListSortDirection.Descending;
                loadCenterSortOrder = SortOrder.Descending;
            }
            else
            {
                direction = ListSortDirection.Ascending;
                loadCenterSortOrder = SortOrder.Ascending;
            }

            loadCenterDataObjects = SortLoadCentersByColumnHeader(headerText, loadCenterDataObjects, direction);
            this.dataGridViewLoadCenter.DataSource = loadCenterDataObjects;
            this.dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = this.loadCenterSortOrder;
        }
        /// <summary>
        /// Sort the load centers by the column header that is selected to be sorted
        /// </summary>
        /// <param name="headerText">The name of the column header to be sorted</param>
        /// <param name="sortedList">List of LoadCenterDataObjects to be sorted</param>
        /// <param name="listSortDirection">Enum to sort either ascending or descending</param>
        private static List<LoadCenterDataObject> SortLoadCentersByColumnHeader
            (string headerText, List<LoadCenterDataObject> sortedList, ListSortDirection listSortDirection)
        {
            // As with the light pole sort, cases key on the designer HeaderText values of the load
            // center columns.
            switch (headerText)
            {
                // The load center number column is ordered with
                // PoleDataManager.NaturalStringComparer; the other columns use their property
                // type's default comparer.
                case "Load Center No.":
                    if (listSortDirection == ListSortDirection.Ascending)
                    {
                        sortedList = sortedList.OrderBy(x => x.loadCenterNumber, new PoleDataManager.NaturalStringComparer()).ToList();
                    }
                    else
                    {
                        sortedList = sortedList.OrderByDescending(x => x.loadCenterNumber, new PoleDataManager.NaturalStringComparer()).ToList();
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
            }
            return sortedList;
        }

        /// <summary>
        /// Locates the double-clicked pole's entity in the drawing: zooms the current view to its
        /// bounds, regenerates and highlights it.
        /// </summary>
        private void dataGridViewLightPoleData_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header-row clicks arrive with RowIndex -1 and are ignored.
            if (e.RowIndex < 0) return;
            DataGridViewRow row = dataGridViewLightPoleData.Rows[e.RowIndex];
            // Cells[0] is the hidden column bound to strDBObjectId, the first one added in the
            // designer; the null-conditional gives null for an empty cell, which the next check
            // turns away.
            string strObjId = row.Cells[0].Value?.ToString();
            if (!String.IsNullOrEmpty(strObjId))
            {
                try
                {
                    // Any failure from here on, such as bad id text, an erased or non-Entity
                    // object, or an entity without bounds, ends up in the empty catch and the
                    // click does nothing.
                    ObjectId objId = StrToObjectID(strObjId);
                    Autodesk.AutoCAD.DatabaseServices.Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                    // The document lock is held around the transaction so the database can be read
                    // from this form's event handler.
                    using (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument())
                    {
                        using (Autodesk.AutoCAD.DatabaseServices.Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                        {
                            Entity entity = (Entity)acTrans.GetObject(objId, OpenMode.ForRead);
                            Handle h = entity.Handle;
                            // Bounds is nullable, and Value throws when the entity has no bounds,
                            // which the catch absorbs.
                            ZoomExtents(entity.Bounds.Value);
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen();
                            // Highlight changes only how the entity is drawn; the transaction is
                            // opened read-only.
                            entity.Highlight();
                            acTrans.Commit();
                        }
                    }
                }
                catch
                {

                }
            }
        }
        /// <summary>
        /// Gets the entity's owning block table record and returns the name of the layout tied to
        /// it. ObjectId.GetObject opens through the database's top transaction, so it has to be
        /// called inside an open transaction.
        /// </summary>
        private string GetLayoutName(Entity entity)
        {
            ObjectId layoutID = entity.BlockId;
            BlockTableRecord btr = (BlockTableRecord)entity.BlockId.GetObject(OpenMode.ForRead);
            //Check for paperspace and get the layout name
            if (btr.LayoutId != null)
            {
                Layout layout = (Layout)btr.LayoutId.GetObject(OpenMode.ForRead);
                return layout.LayoutName;
            }
            else return string.Empty;
        }
        /// <summary>
        /// Centers the current view on the given extents and sizes it to three times their span,
        /// matching the view's aspect ratio. Errors are swallowed and the view stays unchanged.
        /// </summary>
        private void ZoomExtents(Autodesk.AutoCAD.DatabaseServices.Extents3d extents3D)
        {
            Autodesk.AutoCAD.DatabaseServices.Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            Autodesk.AutoCAD.EditorInput.Editor acEd = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            try
            {
                using (Autodesk.AutoCAD.DatabaseServices.Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.ViewTableRecord acView = acEd.GetCurrentView())
                    {
                        Autodesk.AutoCAD.Geometry.Matrix3d matWCStoDCS;
                        // These steps build the display-to-world transform from the view
                        // direction, target and twist; inverting it gives world-to-display, so the
                        // extents are measured in the screen's own axes before sizing the view.
                        matWCStoDCS = Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(acView.ViewDirection);
                        matWCStoDCS = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(acView.Target - Autodesk.AutoCAD.Geometry.Point3d.Origin) * matWCStoDCS;
                        matWCStoDCS = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(-acView.ViewTwist, acView.ViewDirection, acView.Target) * matWCStoDCS;
                        matWCStoDCS = matWCStoDCS.Inverse();
                        extents3D.TransformBy(matWCStoDCS);
                        // Despite its name, width holds the view's aspect ratio, width divided by
                        // height.
                        double width = (acView.Width) / (acView.Height);
                        double tmpWidth = extents3D.MaxPoint.X - extents3D.MinPoint.X;
                        double tmpHeight = extents3D.MaxPoint.Y - extents3D.MinPoint.Y;

                        // Makes the height large enough for the width to fit. Example: aspect 2
                        // (view 200 by 100) and extents 30 by 10: 30 > 10 × 2, so tmpHeight
                        // becomes 30 / 2 = 15.
                        if (tmpWidth > (tmpHeight * width))
                            tmpHeight = (tmpWidth / width);

                        Autodesk.AutoCAD.Geometry.Point2d centerHeight
                            = new Autodesk.AutoCAD.Geometry.Point2d(((extents3D.MaxPoint.X + extents3D.MinPoint.X) / 2.0),
                            ((extents3D.MaxPoint.Y + extents3D.MinPoint.Y) / 2.0));
                        // The factor of 3 leaves a margin round the entity; with the numbers above
                        // the view becomes 45 high and 90 wide, centered on the midpoint of the
                        // extents.
                        acView.Height = tmpHeight * 3.0;
                        acView.Width = tmpWidth * 3.0;
                        acView.CenterPoint = centerHeight;
                        // SetCurrentView applies the edited view record; the enclosing transaction
                        // is committed right after.
                        acEd.SetCurrentView(acView);
                        acTrans.Commit();
                    }
                }
            }
            catch
            {
                //do nothing
            }
        }
        /// <summary>
        /// Turns the grid's id text back into an ObjectId: parentheses are stripped, so "(1234)"
        /// becomes 1234, and the number is used as the native pointer. Text that is not a whole
        /// number makes Convert.ToInt64 throw, which every caller catches.
        /// </summary>
        private ObjectId StrToObjectID(string strObjId)
        {
            string val = strObjId.Replace("(", "").Replace(")", "");
            ObjectId id = new ObjectId((IntPtr)Convert.ToInt64(val));
            return id;
        }

        /// <summary>
        /// Load center version of the double-click handler: same id column, zoom, regen and
        /// highlight steps and the same silent failure.
        /// </summary>
        private void dataGridViewLoadCenter_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex < 0) return;
            DataGridViewRow row = dataGridViewLoadCenter.Rows[e.RowIndex];
            string strObjId = row.Cells[0].Value?.ToString();
            if (!string.IsNullOrEmpty(strObjId))
            {
                try
                {
                    ObjectId objId = StrToObjectID(strObjId);
                    Autodesk.AutoCAD.DatabaseServices.Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                    using (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument())
                    {
                        using (Autodesk.AutoCAD.DatabaseServices.Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                        {
                            Entity entity = (Entity)acTrans.GetObject(objId, OpenMode.ForRead);
                            Handle h = entity.Handle;
                            ZoomExtents(entity.Bounds.Value);
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen();
                            entity.Highlight();
                            acTrans.Commit();
                        }
                    }
                }
                catch
                {

                }
            }
        }

        /// <summary>
        /// Highlights the hovered row's entity without zooming, and runs a document lock, a
        /// transaction and a regen on each cell the pointer enters.
        /// </summary>
        private void dataGridViewLightPoleData_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                // Entering a header cell gives RowIndex -1, and an empty id cell makes
                // Value.ToString throw; both land in the empty catch, so hovering there does
                // nothing.
                DataGridViewRow row = dataGridViewLightPoleData.Rows[e.RowIndex];
                string strObjId = row.Cells[0].Value.ToString();
                ObjectId objId = StrToObjectID(strObjId);
                Autodesk.AutoCAD.DatabaseServices.Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                using (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                    {
                        Entity entity = (Entity)acTrans.GetObject(objId, OpenMode.ForRead);
                        Handle h = entity.Handle;
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen();
                        entity.Highlight();
                        acTrans.Commit();
                    }
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Load center version of the hover highlight, with the same id lookup and silent failure.
        /// </summary>
        private void dataGridViewLoadCenter_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DataGridViewRow row = dataGridViewLoadCenter.Rows[e.RowIndex];
                string strObjId = row.Cells[0].Value.ToString();
                ObjectId objId = StrToObjectID(strObjId);
                Autodesk.AutoCAD.DatabaseServices.Database acCurDb = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
                using (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.Transaction acTrans = acCurDb.TransactionManager.StartTransaction())
                    {
                        Entity entity = (Entity)acTrans.GetObject(objId, OpenMode.ForRead);
                        Handle h = entity.Handle;
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Regen();
                        entity.Highlight();
                        acTrans.Commit();
                    }
                }
            }
            catch
            {

            }
        }
    }
}
