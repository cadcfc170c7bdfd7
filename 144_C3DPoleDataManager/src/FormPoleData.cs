/*
 * Runs a two-grid editor for light pole and load center records, each tied to a drawing entity by
 * an object id. Each grid shows a List of LightPoleDataObject or LoadCenterDataObject. Cell edits,
 * bulk updates from FormBulkLightPole and renumbering through FormPoleRenumber change those
 * objects and set a change flag for that grid. The process buttons hand the whole lists to
 * PoleDataConnector and the report buttons hand them to the data types' report writers; the close
 * handler offers to push both lists when either flag is set. Clicking a column header rebinds a
 * grid to a newly sorted list. Hovering over a row highlights its entity, and double-clicking also
 * zooms the view to it, using the id in the grid's hidden first column.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using C3DLightPoleData;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using PoleDataManager;
using System.Reflection;
using Autodesk.AutoCAD.Windows;
using System.Windows.Forms;

namespace C3DPoleDataManager
{
    public partial class FormPoleData : Form
    {
        internal DBObject currentSelectedObject5 = null;
        /// <summary>
        /// Folder passed to both report writers. It starts as string.Empty, so a report made before
        /// it is assigned gets an empty folder argument.
        /// </summary>
        internal string currentDgnFolder = string.Empty;

        /// <summary>
        /// Set by a typed cell edit, a bulk update or a renumber of light poles.
        /// FormPoleData_FormClosing reads it together with loadCenterDataChanged to decide whether
        /// to offer saving.
        /// </summary>
        internal bool lightPoleDataChanged = false;
        /// <summary>
        /// Load center counterpart of lightPoleDataChanged, set by load center cell edits and
        /// renumbering.
        /// </summary>
        internal bool loadCenterDataChanged = false;
        /// <summary>
        /// One sort direction for the whole light pole grid, not one per column. It starts at None,
        /// so the first header click sorts ascending, and each later click flips it whichever
        /// column is clicked: Pole No. ascending, then a click on Easting gives Easting descending.
        /// </summary>
        internal SortOrder lightPoleSortOrder = SortOrder.None;
        /// <summary>
        /// Same toggle for the load center grid, kept separate from lightPoleSortOrder so sorting
        /// one grid does not flip the other.
        /// </summary>
        internal SortOrder loadCenterSortOrder = SortOrder.None;
        /// <summary>
        /// Builds the controls, clears both change flags and puts the assembly version in the title
        /// bar.
        /// </summary>
        public FormPoleData()
        {
            InitializeComponent();
            // Both flags start false, so the close prompt appears only after an edit, a bulk
            // update or a renumber.
            lightPoleDataChanged = false;
            loadCenterDataChanged = false;

            this.Text = $"Pole Manager (v{Assembly.GetExecutingAssembly().GetName().Version.ToString()})";
        }

        /// <summary>
        /// Pushes every light pole row to the model through PoleDataConnector, not only the
        /// selected ones.
        /// </summary>
        private void buttonProcessLightPoles_Click(object sender, EventArgs e)
        {
            // The cast requires the grid's DataSource to be a List<LightPoleDataObject>. The
            // designer binds a BindingSource, so a list must be assigned before this runs, or the
            // cast throws InvalidCastException.
            List<LightPoleDataObject> poleData = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            PoleDataConnector.PushLightPoleDataToModel(poleData);
        }

        /// <summary>
        /// Same as the light pole button, but it pushes the whole load center list.
        /// </summary>
        private void buttonProcessLoadCenters_Click(object sender, EventArgs e)
        {
            // Same precondition: DataSource must hold a List<LoadCenterDataObject>.
            List<LoadCenterDataObject> centerData = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            PoleDataConnector.PushLoadCenterDataToModel(centerData);
        }

        private void dataGridViewLightPoleData_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Cell edits typed in the grid set these flags, and only the flags drive the prompt
            // on close. Bulk updates and renumbering set them by hand.
            lightPoleDataChanged = true;
            buttonProcessLightPoles.Enabled = true;
        }

        /// <summary>
        /// Load center counterpart of the light pole cell handler. It flags the load center list as
        /// changed and enables its save button.
        /// </summary>
        private void dataGridViewLoadCenter_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            loadCenterDataChanged= true; 
            buttonProcessLoadCenters.Enabled= true;
        }

        /// <summary>
        /// Offers to save when either grid has changes. The event's Cancel is never set, so the
        /// form closes on both Yes and No. No discards the pending changes, and Yes pushes them
        /// before the form goes away.
        /// </summary>
        private void FormPoleData_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (lightPoleDataChanged || loadCenterDataChanged)
            {
                DialogResult dialogResult = System.Windows.Forms.MessageBox.Show("You have unsaved light pole and\\or load center changes\r\nWould you like to save changes?", "Save Changes", MessageBoxButtons.YesNo);

                // Yes pushes both lists together, whichever of the two flags caused the prompt.
                if (dialogResult == DialogResult.Yes)
                {
                    // Process Light Poles Changes
                    List<LightPoleDataObject> poleData = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
                    PoleDataConnector.PushLightPoleDataToModel(poleData);

                    // Process Load Center Changes
                    List<LoadCenterDataObject> centerData = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
                    PoleDataConnector.PushLoadCenterDataToModel(centerData);
                }
            }
        }

        /// <summary>
        /// Main menu entry. The grid's context menu item calls the same updateLightPoles, so both
        /// entries behave the same way.
        /// </summary>
        private void updateLightPolePropertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.updateLightPoles(sender, e);
        }

        /// <summary>
        /// Applies a bulk edit from FormBulkLightPole to every selected light pole row. Each field
        /// is written only when its change flag on the dialog is set, so unchecked fields keep each
        /// pole's own value. For example, with only changeArmLength set and armLength "8", three
        /// selected poles all get armLength "8" and nothing else changes.
        /// </summary>
        private void updateLightPoles (object sender, EventArgs e)
        {
            // SelectedRows counts only fully selected rows. Under the grid's default selection
            // mode, selecting a cell alone does not select its row, so that case reaches the
            // message box.
            if (dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                FormBulkLightPole formBulkLightPole = new FormBulkLightPole();
                // Cancelling or closing the dialog leaves every row untouched.
                if (DialogResult.OK == formBulkLightPole.ShowDialog())
                {
                    DataGridViewSelectedRowCollection drvCollection = dataGridViewLightPoleData.SelectedRows;

                    foreach (DataGridViewRow row in drvCollection)
                    {
                        // DataBoundItem is the LightPoleDataObject itself, so the assignments
                        // below change the same objects that the save and report buttons later
                        // pass on.
                        LightPoleDataObject lightPole = row.DataBoundItem as LightPoleDataObject;

                        // There is one guarded assignment per field. The dialog's names do not
                        // always match the object's: changeNumberLuminaires writes
                        // numberOfLuminaires from numberLuminaires, and changeIESDistribution
                        // writes luminaireIESDistributionType from iESDistribution.
                        if (formBulkLightPole.changePoleNumber) lightPole.poleNumber = formBulkLightPole.poleNumber;
                        if (formBulkLightPole.changePoleOwner) lightPole.poleOwner = formBulkLightPole.poleOwner;
                        if (formBulkLightPole.changeAlignment) lightPole.alignment = formBulkLightPole.alignment;
                        if (formBulkLightPole.changeMaintainigAgency) lightPole.maintainingAgency = formBulkLightPole.maintainingAgency;
                        if (formBulkLightPole.changePoleType) lightPole.poleType = formBulkLightPole.poleType;
                        if (formBulkLightPole.changeFoundationType) lightPole.foundationType = formBulkLightPole.foundationType;
                        if (formBulkLightPole.changeArmLength) lightPole.armLength = formBulkLightPole.armLength;
                        if (formBulkLightPole.changeNumberLuminaires) lightPole.numberOfLuminaires = formBulkLightPole.numberLuminaires;
                        if (formBulkLightPole.changeLuminaireType)  lightPole.luminaireType = formBulkLightPole.luminaireType;
                        if (formBulkLightPole.changeLuminaireMakeModel) lightPole.luminaireMakeModel = formBulkLightPole.luminaireMakeModel;
                        if (formBulkLightPole.changeLuminaireLumens) lightPole.luminaireLumens = formBulkLightPole.luminaireLumens;
                        if (formBulkLightPole.changeIESDistribution) lightPole.luminaireIESDistributionType = formBulkLightPole.iESDistribution;
                        if (formBulkLightPole.changeLuminaireCCT) lightPole.luminaireCCT = formBulkLightPole.luminaireCCT;
                        if (formBulkLightPole.changeMountingHeight) lightPole.luminaireMountingHeight = formBulkLightPole.mountingHeight;
                        if (formBulkLightPole.changeLuminaireTilt) lightPole.luminaireTilt = formBulkLightPole.luminaireTilt;
                        if (formBulkLightPole.changeLuminaireWattage) lightPole.luminaireWattage = formBulkLightPole.luminaireWattage;
                        if (formBulkLightPole.changeLuminaireVoltage) lightPole.luminaireVoltage = formBulkLightPole.luminaireVoltage;
                        // Load center and circuit numbers come from the dialog's
                        // luminaire-prefixed fields.
                        if (formBulkLightPole.changeLoadCenterNumber) lightPole.loadCenterNumber = formBulkLightPole.luminaireLoadCenterNumber;
                        if (formBulkLightPole.changeCircuitNumber) lightPole.circuitNumber = formBulkLightPole.luminaireCircuitNumber;
                        if (formBulkLightPole.changePayitemNumber) lightPole.payItemNumber = formBulkLightPole.payitemNumber;
                        if (formBulkLightPole.changeArmRise) lightPole.armRise = formBulkLightPole.armRise;
                    }
                    // Values were written to the bound objects, not through cells, so
                    // CellValueChanged does not fire. Refresh repaints the rows from the objects,
                    // and the changed flag and the save button are set by hand.
                    lightPoleDataChanged = true;
                    this.Refresh();
                    buttonProcessLightPoles.Enabled = true;
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }

        }

        /// <summary>
        /// Both this main menu item and the context menu's renumberLightPolesToolStripMenuItem1 end
        /// in renumberLightPoles.
        /// </summary>
        private void renumberLightPolesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.renumberLightPoles(sender, e);
            
        }
        /// <summary>
        /// Gives the selected light poles sequential numbers. The first row gets the start number,
        /// each later row adds the increment, and every number is prefixed with the dialog's prefix
        /// text. Example: start 10, increment 5 and prefix "LP-" over three rows give LP-10, LP-15
        /// and LP-20.
        /// </summary>
        private void renumberLightPoles(object sender, EventArgs e)
        {
            if (this.dataGridViewLightPoleData.SelectedRows.Count > 0)
            {
                FormPoleRenumber formPoleRenumber = new FormPoleRenumber();

                if (formPoleRenumber.ShowDialog() == DialogResult.OK)
                {
                    // Helper.GetSelectedRows decides the numbering order. SelectedRows itself is
                    // used only for the empty check above.
                    IEnumerable<DataGridViewRow> selectedRows = Helper.GetSelectedRows(this.dataGridViewLightPoleData);

                    int startNumber = 1;
                    int poleNumber = 0;
                    // A blank or non-numeric start or increment box keeps the default 1.
                    if (!int.TryParse(formPoleRenumber.textBoxStartNumber.Text, out startNumber)) startNumber = 1;
                    int increment = 1;
                    // int.TryParse also fails for values beyond the int range, so such input falls
                    // back to 1 as well. A negative increment parses and counts down: start 5 with
                    // increment -1 gives 5, 4, 3.
                    if (!int.TryParse(formPoleRenumber.textBoxIncrement.Text, out increment)) increment = 1;

                    // first records whether the start number has been used yet. The loop sets the
                    // start on the first row and adds the increment only from the second row on.
                    bool first = false;

                    string prefix = string.Empty;

                    // An empty prefix box leaves prefix as string.Empty, so numbers come out as
                    // plain digits such as "12".
                    if (!string.IsNullOrEmpty(formPoleRenumber.textBoxPoleNumberPrefix.Text))
                    {
                        prefix = formPoleRenumber.textBoxPoleNumberPrefix.Text;
                    }

                    foreach (DataGridViewRow row in selectedRows)
                    {
                        LightPoleDataObject lightPole = row.DataBoundItem as LightPoleDataObject;
                        if (!first)
                        {
                            poleNumber = startNumber;
                            first = true;
                        }
                        else
                        {
                            poleNumber += increment;
                        }

                        // Replaces the whole pole number, so any earlier value, prefix included,
                        // is lost.
                        lightPole.poleNumber = prefix + poleNumber.ToString();
                    }
                    // As with the bulk update, the new numbers bypass cell events, so the flag,
                    // the repaint and the save button are all handled here.
                    lightPoleDataChanged = true;
                    this.Refresh();
                    buttonProcessLightPoles.Enabled = true;
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }
        }

        /// <summary>
        /// Main menu route to renumberLoadCenters; the load center context menu calls the same
        /// method.
        /// </summary>
        private void renumberLoadCentersToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.renumberLoadCenters(sender, e);
        }

        /// <summary>
        /// Applies the same numbering rule as renumberLightPoles to loadCenterNumber. It reuses
        /// FormPoleRenumber, so the prefix comes from the box named for pole numbers.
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
                    int loadcenterNumber = 0;
                    // A blank or non-numeric start or increment falls back to 1, as in the light
                    // pole version.
                    if (!int.TryParse(formPoleRenumber.textBoxStartNumber.Text, out startNumber)) startNumber = 1;
                    int increment = 1;
                    if (!int.TryParse(formPoleRenumber.textBoxIncrement.Text, out increment)) increment = 1;

                    bool first = false;

                    string prefix = string.Empty;

                    if (!string.IsNullOrEmpty(formPoleRenumber.textBoxPoleNumberPrefix.Text))
                    {
                        prefix = formPoleRenumber.textBoxPoleNumberPrefix.Text;
                    }

                    foreach (DataGridViewRow row in selectedRows)
                    {
                        LoadCenterDataObject loadCenter = row.DataBoundItem as LoadCenterDataObject;
                        if (!first)
                        {
                            loadcenterNumber = startNumber;
                            first = true;
                        }
                        else
                        {
                            loadcenterNumber += increment;
                        }

                        // With no prefix and the default start and increment, three selected load
                        // centers become "1", "2" and "3".
                        loadCenter.loadCenterNumber = prefix + loadcenterNumber.ToString();
                    }
                    // Only the load center flag and button are set; the light pole flag keeps
                    // whatever value it had.
                    loadCenterDataChanged = true;
                    this.Refresh();
                    buttonProcessLoadCenters.Enabled = true;
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("No rows are selected to process");
            }

        }


        /// <summary>
        /// Sorts the whole light pole list by the clicked column and rebinds the grid to the
        /// result. The direction comes from toggling lightPoleSortOrder, and the clicked header's
        /// glyph shows the new direction.
        /// </summary>
        private void dataGridViewLightPoleData_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // The header text picks the sort key, not the column name or DataPropertyName. It must
            // match a case in SortLightPolesByColumnHeader exactly, backslash in "Make\ Model"
            // included.
            string headerText = this.dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderText;
            // Uses the same List cast as the save button, so it works only when DataSource holds a
            // List<LightPoleDataObject>.
            List<LightPoleDataObject> source = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            DataGridViewColumn items = this.dataGridViewLightPoleData.Columns[e.ColumnIndex];
            ListSortDirection str = ListSortDirection.Ascending;

            // Any state other than Ascending, including the initial None, leads to an ascending
            // sort.
            if (lightPoleSortOrder == SortOrder.Ascending)
            {
                str = ListSortDirection.Descending;
                lightPoleSortOrder = SortOrder.Descending;
            }
            else
            {
                str = ListSortDirection.Ascending;
                lightPoleSortOrder = SortOrder.Ascending;
            }

            source = SortLightPolesByColumnHeader(headerText, source, str);

            // Assigning a new list rebinds the grid, and its rows are rebuilt from that list. From
            // then on, the save, report and bulk-edit code work on this reordered list, which
            // holds the same LightPoleDataObject instances.
            this.dataGridViewLightPoleData.DataSource = source;
            // Only the clicked column's glyph is set here.
            this.dataGridViewLightPoleData.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = lightPoleSortOrder;
        }


        /// <summary>
        /// Returns a new list ordered by the column named in headerText and leaves the input list
        /// untouched. OrderBy is a stable sort, so rows with equal keys keep their current relative
        /// order. A header with no matching case returns the list as passed, while the caller still
        /// flips the sort state and shows a glyph.
        /// </summary>
        private static List<LightPoleDataObject> SortLightPolesByColumnHeader(string headerText, List<LightPoleDataObject> sortedList, ListSortDirection listSortDirection)
        {
            switch (headerText)
            {
                // Pole No. is the only light pole column compared with NaturalStringComparer, in
                // both directions.
                case "Pole No.":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleNumber, new NaturalStringComparer()));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleNumber, new NaturalStringComparer()));
                        }
                        break;
                    }
                // Easting and Northing are doubles, so they sort by value: 950.5 comes before
                // 1200.0.
                case "Easting":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, double>((LightPoleDataObject x) => x.easting));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, double>((LightPoleDataObject x) => x.easting));
                        }
                        break;
                    }
                case "Northing":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, double>((LightPoleDataObject x) => x.northing));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, double>((LightPoleDataObject x) => x.northing));
                        }
                        break;
                    }
                // The Baseline header maps to the alignment property.
                case "Baseline":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.alignment));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.alignment));
                        }
                        break;
                    }
                // Station and Offset are compared as strings, so their order follows characters,
                // not values: "100" sorts before "95".
                case "Station":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.station));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.station));
                        }
                        break;
                    }
                case "Offset":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.offset));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.offset));
                        }
                        break;
                    }
                // Foundation and the string-keyed cases after it use the default string comparer,
                // so arm lengths "12" and "8" come out as "12", "8" when ascending.
                case "Foundation":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.foundationType));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.foundationType));
                        }
                        break;
                    }
                case "Arm Length":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.armLength));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.armLength));
                        }
                        break;
                    }
                case "Arm Rise":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.armRise));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.armRise));
                        }
                        break;
                    }
                case "Mount Height":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireMountingHeight));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireMountingHeight));
                        }
                        break;
                    }
                case "Qty Luminaires":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.numberOfLuminaires));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.numberOfLuminaires));
                        }
                        break;
                    }
                case "Luminaire Type":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireType));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireType));
                        }
                        break;
                    }
                case "Make\\ Model":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireMakeModel));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireMakeModel));
                        }
                        break;
                    }
                case "Lumens":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireLumens));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireLumens));
                        }
                        break;
                    }
                case "IES Distribution Type":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireIESDistributionType));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireIESDistributionType));
                        }

                        break;
                    }
                case "CCT (K)":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireCCT));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireCCT));
                        }
                        break;
                    }
                // This is the one case where the key type is inferred from luminaireTilt's
                // declared type instead of being written out.
                case "Tilt (deg)":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy((LightPoleDataObject x) => x.luminaireTilt));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending((LightPoleDataObject x) => x.luminaireTilt));
                        }
                        break;
                    }
                case "Luminaire Watts":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireWattage));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireWattage));
                        }
                        break;
                    }
                case "Luminaire Volts":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireVoltage));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.luminaireVoltage));
                        }
                        break;
                    }
                // In this grid, Load Center No. sorts with the default string comparer. The load
                // center grid orders the same values with NaturalStringComparer.
                case "Load Center No.":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.loadCenterNumber));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.loadCenterNumber));
                        }
                        break;
                    }
                case "Circuit No.":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.circuitNumber));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.circuitNumber));
                        }
                        break;
                    }
                case "Pay Item":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.payItemNumber));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.payItemNumber));
                        }


                        break;
                    }
                case "Pole Owner":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleOwner));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleOwner));
                        }
                        break;
                    }
                case "Pole Type":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleType));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, string>((LightPoleDataObject x) => x.poleType));
                        }

                        break;
                    }
                case "Latitude":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, double>((LightPoleDataObject x) => x.latitude));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, double>((LightPoleDataObject x) => x.latitude));
                        }
                        break;
                    }
                case "Longitude":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderBy<LightPoleDataObject, double>((LightPoleDataObject x) => x.longitude));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LightPoleDataObject>(sortedList.OrderByDescending<LightPoleDataObject, double>((LightPoleDataObject x) => x.longitude));
                        }
                        break;
                    }

            }

            // Unmatched headers also arrive here and return the list exactly as it was passed in.
            return sortedList;
        }


        /// <summary>
        /// Writes a report for the full light pole list, in its current grid order, with
        /// currentDgnFolder as the folder argument. The same List cast precondition applies.
        /// </summary>
        private void buttonCreateLightPoleReport_Click(object sender, EventArgs e)
        {
            List<LightPoleDataObject> poleData = (List<LightPoleDataObject>)dataGridViewLightPoleData.DataSource;
            LightPoleDataObject.WriteLightPoleDataReport(poleData, currentDgnFolder);
        }

        /// <summary>
        /// Load center report, built the same way from the whole load center list.
        /// </summary>
        private void buttonCreateLoadCenterReport_Click(object sender, EventArgs e)
        {
            List<LoadCenterDataObject> loadCenterData = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            LoadCenterDataObject.WriteLoadCenterDataReport(loadCenterData, currentDgnFolder);
        }

        /// <summary>
        /// Context menu route to the same bulk update the main menu uses.
        /// </summary>
        private void toolStripMenuItemUpdateLightPoleData_Click(object sender, EventArgs e)
        {
           this.updateLightPoles(sender, e);    
        }

        /// <summary>
        /// Context menu route to renumberLightPoles.
        /// </summary>
        private void renumberLightPolesToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            this.renumberLightPoles(sender, e);
        }

        /// <summary>
        /// Context menu route to renumberLoadCenters.
        /// </summary>
        private void renumberLoadCentersToolStrip_Click(object sender, EventArgs e)
        {
            this.renumberLoadCenters(sender, e);    
        }

        /// <summary>
        /// Load center twin of the light pole header handler. It uses loadCenterSortOrder and
        /// SortLoadCentersByColumnHeader, then rebinds dataGridViewLoadCenter to the sorted list.
        /// </summary>
        private void dataGridViewLoadCenter_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            string headerText = this.dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderText;
            List<LoadCenterDataObject> source = (List<LoadCenterDataObject>)dataGridViewLoadCenter.DataSource;
            DataGridViewColumn items = this.dataGridViewLoadCenter.Columns[e.ColumnIndex];
            ListSortDirection str = ListSortDirection.Ascending;

            // The state moves None, Ascending, Descending, Ascending, and so on, with one state
            // shared by all load center columns.
            if (loadCenterSortOrder == SortOrder.Ascending)
            {
                str = ListSortDirection.Descending;
                loadCenterSortOrder = SortOrder.Descending;
            }
            else
            {
                str = ListSortDirection.Ascending;
                loadCenterSortOrder = SortOrder.Ascending;
            }

            source = SortLoadCentersByColumnHeader(headerText, source, str);

            this.dataGridViewLoadCenter.DataSource = source;
            this.dataGridViewLoadCenter.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = loadCenterSortOrder;
        }


        /// <summary>
        /// Load center version of the header-driven sort. It returns a new, stably sorted list, or
        /// the input unchanged when the header has no case.
        /// </summary>
        private static List<LoadCenterDataObject> SortLoadCentersByColumnHeader(string headerText, List<LoadCenterDataObject> sortedList, ListSortDirection listSortDirection)
        {
            switch (headerText)
            {
                // Load center numbers use NaturalStringComparer for both OrderBy and
                // OrderByDescending.
                case "Load Center No.":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.loadCenterNumber, new NaturalStringComparer()));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.loadCenterNumber, new NaturalStringComparer()));
                        }
                        break;
                    }
                // Coordinate columns are doubles and sort by value.
                case "Easting":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.easting));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.easting));
                        }
                        break;
                    }
                case "Northing":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.northing));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.northing));
                        }
                        break;
                    }
                case "Baseline":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.alignment));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.alignment));
                        }
                        break;
                    }
                // Station, Offset and Pay Item are compared as plain strings with the default
                // comparer.
                case "Station":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.station));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.station));
                        }
                        break;
                    }
                case "Offset":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.offset));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.offset));
                        }
                        break;
                    }
                case "Pay Item":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.payItemNumber));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, string>((LoadCenterDataObject x) => x.payItemNumber));
                        }


                        break;
                    }

                case "Latitude":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.latitude));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.latitude));
                        }
                        break;
                    }
                case "Longitude":
                    {
                        if (listSortDirection == ListSortDirection.Ascending)
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderBy<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.longitude));
                        }
                        else
                        {
                            sortedList = Enumerable.ToList<LoadCenterDataObject>(sortedList.OrderByDescending<LoadCenterDataObject, double>((LoadCenterDataObject x) => x.longitude));
                        }
                        break;
                    }

            }

            return sortedList;
        }

        /// <summary>
        /// Zooms the view to the entity behind the double-clicked light pole row and highlights it.
        /// The entity's ObjectId is rebuilt from the text in the hidden first column. Any failure,
        /// from a bad id string to an entity without bounds, is swallowed, so the user sees no
        /// error.
        /// </summary>
        private void dataGridViewLightPoleData_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Row index -1 is the column header row, and double-clicks there are ignored.
            if (e.RowIndex < 0) return;
            DataGridViewRow row = this.dataGridViewLightPoleData.Rows[e.RowIndex];
            // Cells[0] is the ObjectID column bound to strDBObjectId. Cell indexes follow the
            // Columns collection, so a user dragging columns to new positions does not change it.
            // A null cell value gives null here and skips the rest.
            string objectID = row.Cells[0].Value?.ToString();

            if (!string.IsNullOrEmpty(objectID))
            {
                try
                {
                    ObjectId db4 = this.StrToObjectID(objectID);
                    Document activeDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    Database database = activeDocument.Database;
                    // The document lock wraps the transaction, so the entity can be opened and the
                    // view changed from this form event.
                    using (activeDocument.LockDocument())
                    {
                        using (Transaction transaction = database.TransactionManager.StartTransaction())
                        {
                            // The cast to Entity throws for a non-entity object, and the catch
                            // below absorbs it.
                            Entity entityDBOwner = (Entity)transaction.GetObject(db4, OpenMode.ForRead);
                            var handle = entityDBOwner.Handle;

                            // Bounds is nullable. .Value throws for an entity without extents,
                            // which leaves through the catch before any zoom happens.
                            this.ZoomExtents(entityDBOwner.Bounds.Value);

                            // Regen redraws the display after the view change, and the highlight
                            // is applied afterwards on the redrawn display.
                            activeDocument.Editor.Regen();

                            entityDBOwner.Highlight();

                            // Nothing was modified, so committing only ends the transaction.
                            transaction.Commit();
                        }
                    }
                }
                catch
                {
                }
            }

        }
        /// <summary>
        /// Looks up the name of the layout that owns entity. The owning BlockTableRecord gives
        /// LayoutId, which opens the Layout. ObjectId.GetObject works through the top transaction,
        /// so a transaction must be active when this is called.
        /// </summary>
        private string GetLayoutName(Autodesk.AutoCAD.DatabaseServices.Entity entity)
        {
            ObjectId blockId = entity.BlockId;
            BlockTableRecord blockTableRecord = (BlockTableRecord)entity.BlockId.GetObject(OpenMode.ForRead);
            ObjectId layoutId = blockTableRecord.LayoutId;
            // An owner block that is not a layout has a null LayoutId, and opening it throws.
            Layout layout = (Layout)blockTableRecord.LayoutId.GetObject(OpenMode.ForRead);
            return layout.LayoutName;
        }


        /// <summary>
        /// Sets the current view so that extents3D fills it with room to spare. The extents are
        /// moved into view coordinates, padded to the view's aspect, scaled by three and centered.
        /// Any exception is swallowed, leaving the zoom unapplied.
        /// </summary>
        private void ZoomExtents(Autodesk.AutoCAD.DatabaseServices.Extents3d extents3D)
        {
            Autodesk.AutoCAD.DatabaseServices.Database database = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            Autodesk.AutoCAD.EditorInput.Editor editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            

            try
            {
                // This transaction opens inside the caller's transaction. TransactionManager
                // allows nesting, and this inner one is committed first.
                using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = database.TransactionManager.StartTransaction())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.ViewTableRecord view = editor.GetCurrentView())
                    {
                        // Builds the view-to-world matrix: the plane of the view direction, moved
                        // to the view target, then turned by the negative twist.
                        Autodesk.AutoCAD.Geometry.Matrix3d curViewMat =
                            Autodesk.AutoCAD.Geometry.Matrix3d.PlaneToWorld(view.ViewDirection);
                        curViewMat = Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(
                            view.Target -
                            Autodesk.AutoCAD.Geometry.Point3d.Origin) * curViewMat;
                        //The extents will be transformed by the inverse of the current view transformation.
                        curViewMat = Autodesk.AutoCAD.Geometry.Matrix3d.Rotation(
                            -(view.ViewTwist),
                            view.ViewDirection,
                            //This will be the axis of rotation
                            view.Target
                            //This will be the point of rotation.
                        ) * curViewMat;


                        // After TransformBy, X and Y run across and up the screen. The width,
                        // height and center computed below rely on that.
                        curViewMat = curViewMat.Inverse();
                        extents3D.TransformBy(curViewMat);
                        // Example: a view 200 wide and 100 high gives viewRatio 2. Extents 40 by
                        // 10 are wider than 10 × 2, so height becomes 20, and the final view is
                        // 120 by 60, keeping the 2:1 shape.
                        double viewRatio = (view.Width / view.Height);
                        // Taller extents skip the adjustment: 10 wide and 40 high give a view 30
                        // wide and 120 high.
                        double width = (extents3D.MaxPoint.X - extents3D.MinPoint.X);
                        double height = (extents3D.MaxPoint.Y - extents3D.MinPoint.Y);
                        //Expand the height to match the view ratio when the extents are wider
                        if (width > (height * viewRatio))
                        {
                            height = width / viewRatio;
                        }

                        Autodesk.AutoCAD.Geometry.Point2d center =
                            new Autodesk.AutoCAD.Geometry.Point2d(
                                (extents3D.MaxPoint.X + extents3D.MinPoint.X) / 2.0,
                                (extents3D.MaxPoint.Y + extents3D.MinPoint.Y) / 2.0);

                        // The factor of 3 leaves some space around the object
                        view.Height = height * 3.0;

                        view.Width = width * 3.0;


                        // CenterPoint is a 2D point in view coordinates, which is why the center
                        // is taken from the transformed extents.
                        view.CenterPoint = center;

                        // SetCurrentView applies the edited record to the active viewport, and the
                        // using block then disposes the record.
                        editor.SetCurrentView(view);
                        tr.Commit();
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Turns the grid's object id text back into an ObjectId. Parentheses are stripped and the
        /// rest is read as a 64-bit integer, so "(123456)" becomes 123456. Non-numeric or
        /// out-of-range text throws, and the calling handlers catch it. The number is the native
        /// value an ObjectId wraps, so it resolves only within the AutoCAD session that produced
        /// it.
        /// </summary>
        private ObjectId StrToObjectID(string strObjId)
            {
            string str = strObjId.Replace("(", "").Replace(")", "");
            ObjectId objectId = new ObjectId((nint)Convert.ToInt64(str));

                return objectId;
            }

        /// <summary>
        /// Load center twin of the light pole double-click. It zooms to and highlights the entity
        /// named in the hidden first column, ignores clicks on the header row and swallows any
        /// failure.
        /// </summary>
        private void dataGridViewLoadCenter_CellMouseDoubleClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.RowIndex < 0) return;
            DataGridViewRow row = this.dataGridViewLoadCenter.Rows[e.RowIndex];
            // Same column-0 rule as the light pole grid: strDBObjectId is the first column of
            // dataGridViewLoadCenter.
            string objectID = row.Cells[0].Value?.ToString();

            if (!string.IsNullOrEmpty(objectID))
            {
                try
                {
                    ObjectId db4 = this.StrToObjectID(objectID);
                    Document activeDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    Database database = activeDocument.Database;
                    using (activeDocument.LockDocument())
                    {
                        using (Transaction transaction = database.TransactionManager.StartTransaction())
                        {
                            Entity entityDBOwner = (Entity)transaction.GetObject(db4, OpenMode.ForRead);
                            var handle = entityDBOwner.Handle;

                            this.ZoomExtents(entityDBOwner.Bounds.Value);

                            activeDocument.Editor.Regen();

                            entityDBOwner.Highlight();

                            transaction.Commit();
                        }
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Highlights the light pole's entity whenever the pointer enters one of its cells, without
        /// zooming. It runs a full Regen for every cell the pointer crosses. Header cells give row
        /// index -1 and Rows[-1] throws; that, a null cell value and a bad id all end in the empty
        /// catch.
        /// </summary>
        private void dataGridViewLightPoleData_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DataGridViewRow row = this.dataGridViewLightPoleData.Rows[e.RowIndex];
                // Unlike the double-click, Value is read here without a null check; a null throws
                // and is caught below.
                string objectID = row.Cells[0].Value.ToString();
                Autodesk.AutoCAD.DatabaseServices.ObjectId db4 = this.StrToObjectID(objectID);
                Autodesk.AutoCAD.ApplicationServices.Document activeDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                Autodesk.AutoCAD.DatabaseServices.Database database = activeDocument.Database;
                using (activeDocument.LockDocument())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.Transaction transaction = database.TransactionManager.StartTransaction())
                    {
                        Autodesk.AutoCAD.DatabaseServices.Entity entityDBOwner = (Autodesk.AutoCAD.DatabaseServices.Entity)transaction.GetObject(db4, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                        var handle = entityDBOwner.Handle;

                        activeDocument.Editor.Regen();

                        entityDBOwner.Highlight();

                        transaction.Commit();
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Load center version of the hover highlight, with the same Regen-then-Highlight order and
        /// the same silent catch.
        /// </summary>
        private void dataGridViewLoadCenter_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DataGridViewRow row = this.dataGridViewLoadCenter.Rows[e.RowIndex];
                string objectID = row.Cells[0].Value.ToString();
                Autodesk.AutoCAD.DatabaseServices.ObjectId db4 = this.StrToObjectID(objectID);
                Autodesk.AutoCAD.ApplicationServices.Document activeDocument = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                Autodesk.AutoCAD.DatabaseServices.Database database = activeDocument.Database;

                using (activeDocument.LockDocument())
                {
                    using (Autodesk.AutoCAD.DatabaseServices.Transaction transaction = database.TransactionManager.StartTransaction())
                    {
                        Autodesk.AutoCAD.DatabaseServices.Entity entityDBOwner = (Autodesk.AutoCAD.DatabaseServices.Entity) transaction.GetObject(db4, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);

                        var handle = entityDBOwner.Handle;
  
                        activeDocument.Editor.Regen();

                        entityDBOwner.Highlight();

                        transaction.Commit();
                    }
                }
            }
            catch
            {
            }
        }
    }
}
