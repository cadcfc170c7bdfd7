/*
 * Hosts the linked-data grid as a floating MicroStation dock panel and turns toolbar clicks,
 * context-menu choices and grid events into calls on Application.Dgn, Application.Data and
 * Application.Settings. The grid is bound to Application.Data.LinkedFilesBinding, and each row's
 * ID and SecondaryIDs identify the design-file elements that FitView, delete, lock and update act
 * on. FreezeDisplay and UpdateDisplay form a pair: the first suspends grid events, disables the
 * form and empties the data, and the second re-colors rows, re-enables the form and resumes
 * events. Selection changes start ShowTransientTimer, whose ticks use RowUpdateTracker to redraw
 * bounding rectangles only when the selection or a cell origin has changed. NewLink and the
 * placement callbacks save the annotation scale lock before placing and restore it in
 * PlacementCommandCleanup.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

using Bentley.Windowing;

using App.Commands;
using App.LinkedFiles;

using beltalor = BELTALOR.Helpers;
using ustn = Bentley.Interop.MicroStationDGN;

namespace App.Forms
{
    public partial class MainForm: Form
    {
        /// <summary>
        /// Dock panel wrapper returned by the MicroStation window manager; its caption and close
        /// behaviour are set here rather than on the Form.
        /// </summary>
        internal WindowContent m_windowContent;

        /// <summary>
        /// While true, CurrentCellChanged does nothing. The constructor and FreezeDisplay set it;
        /// only UpdateDisplay clears it, so the grid stays silent until the first UpdateDisplay
        /// call.
        /// </summary>
        internal bool SuspendDataGridEvents = false;
        /// <summary>
        /// Reset by PlacementCommandStarted; if it is still false when PlacementCommandExited runs,
        /// the link dialog is shown again for the same LinkedFile.
        /// </summary>
        internal bool PlacementCommandAccepted = false;

        /// <summary>
        /// Rebuilt on every right-click so item text and enabled states match the row under the
        /// mouse.
        /// </summary>
        private ContextMenu dataGridContextMenu = null;
        /// <summary>
        /// Polls the selection and element positions; once started it keeps ticking and is stopped
        /// only in the exception path of its Tick handler.
        /// </summary>
        private Timer ShowTransientTimer = null;

        /// <summary>
        /// Annotation scale lock as it was before a placement or update, written back by
        /// PlacementCommandCleanup, ShowLinkInfoForm() and UpdateLinkGraphics.
        /// </summary>
        private bool savedAnnotationScaleLock = false;

        public MainForm()
        {
            InitializeComponent();
            // Events stay off during construction so that binding the data source in
            // ConstructDataGrid does not trigger transient drawing.
            SuspendDataGridEvents = true;
            var wm =  WindowManager.GetForMicroStation();
            // The panel starts floating, and the flags below forbid docking it to any edge, the
            // center, or rolling it up.
            m_windowContent = wm.DockPanel(this, this.Name, this.Name, DockLocation.Floating);
            m_windowContent.CanDockHorizontally = false;
            m_windowContent.CanDockInCenter = false;
            m_windowContent.CanDockVertically = false;
            m_windowContent.CanRollUpFloating = false;
            m_windowContent.Caption = "PELTELIN Linked Data Manager";

            // Adding the version number to the caption is only for debugging, so you can tell what version
            // of the code is running.
            Version ver = Assembly.GetExecutingAssembly().GetName().Version;
            // Major uses "#" and the others "00", so version 3.4.7 gives "3.04.07"; a major of 0
            // prints nothing before the first dot.
            m_windowContent.Caption += " " + string.Format("{0:#}.{1:00}.{2:00}", ver.Major, ver.Minor, ver.Build);
            // Intercepts closing of the dock panel so a user close hides the window instead of
            // closing it.
            m_windowContent.ContentCloseQuery += new ContentCloseEventHandler(m_windowContent_ContentCloseQuery);

            this.FormClosed += new FormClosedEventHandler(MainForm_FormClosed);

            // Columns must be created before the timer exists; the grid handlers wired there can
            // call ShowTransient only after UpdateDisplay clears SuspendDataGridEvents.
            ConstructDataGrid();

            ShowTransientTimer = new Timer();
            // Placeholder interval; ShowTransient overwrites it before each Start.
            ShowTransientTimer.Interval = 1000;
            ShowTransientTimer.Tick += new EventHandler(ShowTransientTimer_Tick);
        }

        internal void PlacementCommandStarted()
        {
            // Called as a placement command begins so a stale true from an earlier placement
            // cannot suppress the repeat in PlacementCommandExited.
            PlacementCommandAccepted = false;
        }

        internal void PlacementCommandExited(LinkedFile linkedFile)
        {
            // The default command is restarted first so that a repeated NewLink starts from an
            // idle command state.
            AddInMain.ComApp.CommandState.StartDefaultCommand();

            // If the user exits the command without creating the link then this
            // will repeat the command.
            if (!PlacementCommandAccepted)
            {
                // Reopens the link dialog pre-filled with the same LinkedFile; cancelling that
                // dialog is the way out of the repeat loop.
                NewLink(linkedFile);
            }
        }

        internal void PlacementCommandCleanup()
        {
            // Restores the value captured in NewLink just before the placement command was run.
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = savedAnnotationScaleLock;
        }

        private void ConstructDataGrid()
        {
            // Builds the grid columns by hand before binding; hidden columns remain available to
            // code that reads cells by name.
            dataGridView1.RowHeadersVisible = false;

            DataGridViewCellStyle style = new DataGridViewCellStyle();
            style.BackColor = Color.Aqua;
            style.Font = new Font("Arial", 7, System.Drawing.FontStyle.Regular);
            // Only the header style is aqua with a 7 point Arial font; body cells get wheat from
            // each column's cell template.
            dataGridView1.ColumnHeadersDefaultCellStyle = style;

            dataGridView1.AllowUserToAddRows = false;
            dataGridView1.AllowUserToDeleteRows = false;
            // The grid is view-only; every change goes through the dialogs and Application.Dgn
            // methods.
            dataGridView1.ReadOnly = true;

            dataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            // Full-row multi-select is what DeleteLink, DeleteLinkAndGraphics, UpdateLinkGraphics
            // and the transient timer iterate over.
            dataGridView1.MultiSelect = true;

            dataGridView1.RowHeadersVisible = false;
            dataGridView1.RowHeadersWidth = 30;
            dataGridView1.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;

            dataGridView1.AllowUserToResizeRows = false;

            dataGridView1.CurrentCellChanged += new EventHandler(dataGridView1_CurrentCellChanged);
            dataGridView1.MouseUp += new MouseEventHandler(dataGridView1_MouseUp);
            dataGridView1.CellDoubleClick += new DataGridViewCellEventHandler(dataGridView1_CellDoubleClick);

            // Columns are added with Name equal to the bound property, so later lookups such as
            // Cells["ID"] and Cells["AbsolutePath"] use the property names.
            AddTextBoxColumn("ID", "ID", "System.Int64", 50);
            AddTextBoxColumn("SecondaryIDs", "SecondaryIDs", "System.String", 250);
            AddTextBoxColumn("TimeStamp", "TimeStamp", "System.DateTime", 75);
            AddTextBoxColumn("LayoutFileTimeStamp", "LayoutFileTimeStamp", "System.DateTime", 75);
            AddTextBoxColumn("Source Path", "SourcePath", "System.String", 250);
            AddTextBoxColumn("Absolute Path", "AbsolutePath", "System.String", 250);
            AddTextBoxColumn("Description", "Description", "System.String", 250);
            AddTextBoxColumn("Type", "Type", "System.String", 50);
            // AddCheckBoxColumn sets Name to the display text; for these three columns display and
            // property name match, so Cells["Locked"] and Columns["PlotScale"] still resolve.
            AddCheckBoxColumn("Update", "Update", 50);
            AddCheckBoxColumn("Locked", "Locked", 50);
            AddCheckBoxColumn("PlotScale", "PlotScale", 50);
            AddTextBoxColumn("Settings Level", "SettingsLevel", "System.String", 250);
            AddTextBoxColumn("Settings Group Name", "SettingsGroupName", "System.String", 250);

            // Binding after the manual columns lets the grid add columns for the remaining
            // properties, such as the worksheet and table settings hidden below.
            dataGridView1.DataSource = Application.Data.LinkedFilesBinding;

            // Columns that are bound but not shown; their cells are still read, for example
            // SecondaryIDs and AbsolutePath.
            dataGridView1.Columns["SecondaryIDs"].Visible = false;
            dataGridView1.Columns["TimeStamp"].Visible = false;
            dataGridView1.Columns["LayoutFileTimeStamp"].Visible = false;
            dataGridView1.Columns["AbsolutePath"].Visible = false;
            dataGridView1.Columns["SettingsLevel"].Visible = false;
            dataGridView1.Columns["SettingsGroupName"].Visible = false;
            dataGridView1.Columns["PlotScale"].Visible = false;

            // These names are not added above, so they must come from the bound data; if one is
            // absent the indexer returns null and setting Visible throws.
            dataGridView1.Columns["WorksheetName"].Visible = false;
            dataGridView1.Columns["TableTitleCell"].Visible = false;
            dataGridView1.Columns["TableHeaderRows"].Visible = false;
            dataGridView1.Columns["TableWidth"].Visible = false;
            dataGridView1.Columns["TableHeight"].Visible = false;
            dataGridView1.Columns["TableArrayX"].Visible = false;
            dataGridView1.Columns["TableArrayY"].Visible = false;
            dataGridView1.Columns["TablePrintArea"].Visible = false;

            dataGridView1.Columns["TextMaxLines"].Visible = false;

            dataGridView1.Columns["WordPageSpacing"].Visible = false;
            dataGridView1.Columns["WordPageBoundary"].Visible = false;

            dataGridView1.Columns["QtyReport"].Visible = false;
            dataGridView1.Columns["QtyReportHeaderRows"].Visible = false;
            dataGridView1.Columns["QtyReportArrayX"].Visible = false;
            dataGridView1.Columns["QtyReportCellLibrary"].Visible = false;
            dataGridView1.Columns["QtyReportCellName"].Visible = false;
            dataGridView1.Columns["QtyReportCellOffsetX"].Visible = false;
            dataGridView1.Columns["QtyReportCellOffsetY"].Visible = false;

            // Wired last so a sort during setup cannot call UpdateDisplay before the grid is
            // complete.
            dataGridView1.Sorted += new EventHandler(dataGridView1_Sorted);
        }

        private void dataGridView1_Sorted(object sender, EventArgs e)
        {
            // Sorting changes the row order, so row colors and the status label are refreshed;
            // UpdateDisplay also re-enables the form and grid events.
            UpdateDisplay(false);
        }

        private void dataGridView1_CurrentCellChanged(object sender, EventArgs e)
        {
            // Guards against the burst of current-cell changes caused by binding, clearing or
            // re-selecting rows.
            if (SuspendDataGridEvents) { return; }

            Application.Dgn.ClearAllTransients();
            // Waits 100 ms before the tick draws, so rapid arrow-key moves cause one redraw
            // instead of many.
            ShowTransient(100);
        }

        private void dataGridView1_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // A double-click on any cell zooms to the current row's graphics.
            FitView();
        }

        private void dataGridView1_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                // Only a right-click over a cell shows the menu; clicks on headers or empty space
                // do nothing.
                if (e.Button == MouseButtons.Right)
                {
                    DataGridView.HitTestInfo _hitTest = dataGridView1.HitTest(e.X, e.Y);
                    if (_hitTest.Type == DataGridViewHitTestType.Cell)
                    {
                        // With more than one row selected, a right-click on one of them keeps the
                        // current cell so the multi-selection survives; a click on an unselected
                        // row, or with one or no row selected, moves the current cell there.
                        bool mouseIsOverCurrentCell = true;
                        bool mouseIsOverSelectedCell = false;
                        if (dataGridView1.SelectedRows.Count > 1)
                        {
                            // If there are multiple selected rows then clicking on a row will not
                            // automatically make it the current row.
                            if (dataGridView1.Rows[_hitTest.RowIndex].Selected)
                            {
                                // Leave the current row unchanged
                                mouseIsOverCurrentCell = false;
                                mouseIsOverSelectedCell = true;
                            }
                        }
                        
                        if (mouseIsOverCurrentCell)
                        {
                            // Moving the current cell in full-row mode also selects that row and
                            // raises CurrentCellChanged, which schedules new transients.
                            dataGridView1.CurrentCell = dataGridView1.Rows[_hitTest.RowIndex].Cells[0];
                        }

                        // Cast fails if Locked is null; the outer catch then swallows the error
                        // and no menu appears.
                        bool lockedValue = (bool)dataGridView1.Rows[_hitTest.RowIndex].Cells["Locked"].Value;
                        string lockText = "Lock Data";
                        if (lockedValue)
                        {
                            lockText = "Unlock Data";
                        }

                        // Item indexes used below: 0 Open Source, 1 Update Now, 2 Fit, 3
                        // Lock/Unlock, 4 separator, 5 Delete Link, 6 Delete Link and Graphics, 7
                        // separator, 8 Properties, 9 separator, 10 Add.
                        dataGridContextMenu = new ContextMenu();
                        dataGridContextMenu.MenuItems.Add("Open Source", new EventHandler(contextMenu_openSource));
                        dataGridContextMenu.MenuItems.Add("Update Now", new EventHandler(contextMenu_updateNow));
                        dataGridContextMenu.MenuItems.Add("Fit", new EventHandler(contextMenu_fitView));
                        dataGridContextMenu.MenuItems.Add(lockText, new EventHandler(contextMenu_lockToggle));
                        dataGridContextMenu.MenuItems.Add("-");
                        dataGridContextMenu.MenuItems.Add("Delete Link", new EventHandler(contextMenu_deleteLink));
                        dataGridContextMenu.MenuItems.Add("Delete Link and Graphics", new EventHandler(contextMenu_deleteLinkAndGraphics));
                        dataGridContextMenu.MenuItems.Add("-");
                        dataGridContextMenu.MenuItems.Add("Properties", new EventHandler(contextMenu_properties));
                        dataGridContextMenu.MenuItems.Add("-");
                        dataGridContextMenu.MenuItems.Add("Add (Create Link)", new EventHandler(contextMenu_createLink));

                        // A missing or unreadable AbsolutePath leaves pathExists false instead of
                        // aborting the menu.
                        bool pathExists = false;
                        try
                        {
                            string absolutePath = (string) dataGridView1.Rows[_hitTest.RowIndex].Cells["AbsolutePath"].Value;
                            if (System.IO.File.Exists(absolutePath))
                            {
                                pathExists = true;
                            }
                        }
                        catch{}

                        // Open Source is offered only when the source file exists on disk.
                        dataGridContextMenu.MenuItems[0].Enabled = pathExists;
                        dataGridContextMenu.MenuItems[1].Enabled = pathExists;

                        // Items that modify the active model or open its editing dialogs are
                        // enabled only when the model is writable.
                        bool isFileWritable = !AddInMain.ComApp.ActiveModelReference.IsReadOnly;
                        dataGridContextMenu.MenuItems[1].Enabled = isFileWritable;
                        dataGridContextMenu.MenuItems[3].Enabled = isFileWritable;

                        dataGridContextMenu.MenuItems[5].Enabled = isFileWritable;
                        dataGridContextMenu.MenuItems[6].Enabled = isFileWritable;

                        dataGridContextMenu.MenuItems[8].Enabled = isFileWritable;

                        dataGridContextMenu.MenuItems[10].Enabled = isFileWritable;

                        // If there is more than one selected row then disable some menu items. Only
                        // commands that will work on a multi-selection will stay active.
                        if (mouseIsOverSelectedCell)
                        {
                            // For a multi-selection only Update Now and the two delete items stay
                            // enabled, because the other actions use only the current row.
                            dataGridContextMenu.MenuItems[0].Enabled = false;
                            dataGridContextMenu.MenuItems[2].Enabled = false;
                            dataGridContextMenu.MenuItems[3].Enabled = false;

                            dataGridContextMenu.MenuItems[8].Enabled = false;

                            dataGridContextMenu.MenuItems[10].Enabled = false;
                        }

                        // Shown at the click position relative to the grid.
                        dataGridContextMenu.Show(dataGridView1, new Point(e.X, e.Y));
                    }
                }
            }
            catch{}
        }

        /// <summary>
        /// Leaves the form disabled and grid events off; nothing here re-enables them, so an
        /// UpdateDisplay call must follow.
        /// </summary>
        internal void FreezeDisplay()
        {
            // When all linked file data is deleted then the DataGridView component does not behave well. So
            // we should temporarily turn off events so that the DataGridView does not attempt to update.
            // We can use the Enabled state of the Form to dictate which events should be responded to and which ones not.
            SuspendDataGridEvents = true;
            // The disabled form also blocks toolbar and grid input while the data list is empty.
            this.Enabled = false;

            // Cleanup
            Application.Dgn.ClearAllTransients();
            // Emptying the bound list removes every row, which is why events were suspended first.
            Application.Data.LinkedFiles.Clear();
        }

        internal void UpdateDisplay(bool selectLastRow)
        {
            // Force a rebuild of the data grid.
            this.Size = new Size(this.Size.Width + 1, this.Size.Height - 1);
            // Growing then shrinking the form by one pixel forces a relayout that rebuilds the
            // visible grid rows.
            this.Size = new Size(this.Size.Width - 1, this.Size.Height + 1);

            // Color any missing (broken) links in red.
            if (dataGridView1.Rows != null)
            {
                // Rows whose source file exists are black and others red; a null path throws in
                // ToString, is caught, and leaves that row's color unchanged.
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    try
                    {
                        string absolutePath = row.Cells["AbsolutePath"].Value.ToString();
                        if (System.IO.File.Exists(absolutePath))
                        {
                            row.DefaultCellStyle.ForeColor = Color.Black;
                        }
                        else
                        {
                            row.DefaultCellStyle.ForeColor = Color.Red;
                        }
                    }
                    catch{}
                }
            }

            // Auto-select the last row.
            if (selectLastRow && dataGridView1.Rows.Count > 0)
            {
                // Used after adding a link so the new last row becomes selected and current;
                // setting CurrentCell after enabling would raise transients, here events are still
                // suspended.
                dataGridView1.Rows[dataGridView1.Rows.Count - 1].Selected = true;
                dataGridView1.CurrentCell = dataGridView1[0, dataGridView1.Rows.Count - 1];
            }

            // Reset internal flags.
            this.Enabled = true;
            // Grid events resume only now, after rows are colored and the selection is set.
            SuspendDataGridEvents = false;

            // Update Project Folder status. Red if not found.
            if (Application.ProjectRoot != "")
            {
                // An empty ProjectRoot is the signal that the design file is outside a project
                // folder, shown in red.
                toolStripStatusLabel1.Text = Application.ProjectRoot;
                toolStripStatusLabel1.ForeColor = Color.Black;
            }
            else
            {
                toolStripStatusLabel1.Text = "Project folder not found";
                toolStripStatusLabel1.ForeColor = Color.Red;
            }

            // Disable toolbar if read-only.
            if (AddInMain.ComApp.ActiveModelReference.IsReadOnly)
            {
                // Appended after the project text, e.g. "Project folder not found [Read-Only]",
                // and the whole toolbar is disabled.
                toolStripStatusLabel1.Text += " [Read-Only]";
                toolStrip1.Enabled = false;
            }
            else
            {
                toolStrip1.Enabled = true; 
            }
        }

        internal void ShowTransient(int milliseconds)
        {
            // The interval is the delay before the first tick; each later tick repeats after the
            // same delay until Stop.
            ShowTransientTimer.Interval = milliseconds;
            ShowTransientTimer.Start();
        }

        /// <summary>
        /// Remembers which rows had rectangles drawn and where their cells were, so ticks redraw
        /// only on change.
        /// </summary>
        private RowUpdateTracker rowTracker = new RowUpdateTracker();

        /// <summary>
        /// Keeps rows and rowPoints as parallel lists: rowPoints[i] is the last known origin of the
        /// element for rows[i].
        /// </summary>
        class RowUpdateTracker
        {
            bool HasRow(DataGridViewRow row)
            {
                // Compares by reference, so a row is tracked once however many ticks see it
                // selected.
                foreach (DataGridViewRow r in rows)
                {
                    if (r == row) return true;
                }

                return false;
            }
            public void AddRow(DataGridViewRow row)
            {
                if (!HasRow(row))
                {
                    // A newly tracked row always forces one redraw on the next NeedsUpdate call.
                    forceUpdate = true;

                    rows.Add(row);
                    long id = (long)row.Cells["ID"].Value;

                    var ap = AddInMain.ComApp.ActiveModelReference;

                    // Looks up the element by the row's ID in the active model; the interop call
                    // takes the ID by ref.
                    var el = (ustn.Element)ap.GetElementByID(ref id);
                    if (el.IsCellElement())
                    {
                        ustn.Point3d rowPoint = el.AsCellElement().Origin;
                        rowPoints.Add(rowPoint);
                    }
                    else
                    {
                        // Non-cell elements get an origin of (0,0,0), and NeedsUpdate never
                        // compares them, so moving such an element alone does not trigger a
                        // redraw.
                        ustn.Point3d rowPoint = new ustn.Point3d();
                        rowPoint.X = 0;
                        rowPoint.Y = 0;
                        rowPoint.Z = 0;
                        rowPoints.Add(rowPoint);
                    }
                }
            }
            
            /// <summary>
            /// Returns true if any tracked cell's origin moved since the last call, or if rows were
            /// added, removed or reset; it also stores the new origins.
            /// </summary>
            public bool NeedsUpdate()
            {
                bool needsUpdate = false;

                for (int i = 0; i < rows.Count; i++)
                {
                    long id = (long)rows[i].Cells["ID"].Value;

                    ustn.ModelReference mr = AddInMain.ComApp.ActiveModelReference;
                    ustn.Element el = (ustn.Element)mr.GetElementByID(ref id);

                    if (el.IsCellElement())
                    {
                        ustn.Point3d newPoint = el.AsCellElement().Origin;
                        ustn.Point3d currPoint = rowPoints[i];

                        // Exact comparison per coordinate: origin (10,5,0) becoming (10,5.5,0)
                        // counts as moved.
                        if ((newPoint.X != currPoint.X)
                            || (newPoint.Y != currPoint.Y)
                            || (newPoint.Z != currPoint.Z))
                        {
                            needsUpdate = true;
                            currPoint.X = newPoint.X;
                            currPoint.Y = newPoint.Y;
                            currPoint.Z = newPoint.Z;
                            // Stored back into the list so the next tick compares against the new
                            // origin rather than reporting the same move again.
                            rowPoints[i] = currPoint;
                        }
                    }
                }

                if (forceUpdate)
                {
                    needsUpdate = true;
                    // The forced flag is consumed here, so one add or remove causes exactly one
                    // redraw.
                    forceUpdate = false;
                }

                return needsUpdate;
            }

            /// <summary>
            /// Drops tracked rows that are no longer selected, comparing by reference, and keeps
            /// rowPoints aligned with rows.
            /// </summary>
            public void RemoveAllNotIn(List<DataGridViewRow> currRows)
            {
                for (int i = 0; i < rows.Count; i++)
                {
                    bool found = false;
                    foreach (var p in currRows)
                    {
                        if (p == rows[i])
                        {
                            found = true;
                            break;
                        }
                    }

                    if (!found)
                    {
                        forceUpdate = true;
                        rows.RemoveAt(i);
                        rowPoints.RemoveAt(i);
                        // Steps back so the element that shifted into index i after RemoveAt is
                        // checked too; e.g. removing index 1 of 3 moves index 2 to 1.
                        i--;
                    }
                }
            }

            /// <summary>
            /// Used after a drawing error so the next successful tick starts fresh and redraws.
            /// </summary>
            public void Reset()
            {
                rows.Clear();
                rowPoints.Clear();
                forceUpdate = true;
            }
            
            private List<DataGridViewRow> rows = new List<DataGridViewRow>();
            private List<ustn.Point3d> rowPoints = new List<ustn.Point3d>();

            private bool forceUpdate = true;
        }

        private void ShowTransientTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                // Runs on every tick: gathers currently selected rows, syncs the tracker, and
                // redraws only when NeedsUpdate says so.
                var selectedRows = new List<DataGridViewRow>(dataGridView1.Rows.Count);

                foreach (var r in dataGridView1.Rows)
                {
                    // Enumerate all visible and selected rows.
                    DataGridViewRow row = (DataGridViewRow)r;
                    if (row.Selected)
                    {
                        rowTracker.AddRow(row);
                        selectedRows.Add(row);
                    }
                }

                // Must run after the adds so deselected rows are dropped before NeedsUpdate
                // compares positions.
                rowTracker.RemoveAllNotIn(selectedRows);

                if (rowTracker.NeedsUpdate())
                {
                    // All transients are cleared and every selected row redrawn, rather than only
                    // the changed ones.
                    Application.Dgn.ClearAllTransients();

                    foreach (DataGridViewRow row in selectedRows)
                    {
                        List<long> elementIDs = new List<long>();
                        List<string> elementSecondaryIDs = new List<string>();

                        long primaryID = (long)row.Cells["ID"].Value;
                        string secondaryIDs = row.Cells["SecondaryIDs"].Value.ToString();
                        elementIDs.Add(primaryID);
                        elementSecondaryIDs.Add(secondaryIDs);

                        // The lists hold one entry per row, so this draws one bounding rectangle
                        // from the row's ID and its SecondaryIDs string.
                        for (int i = 0; i < elementIDs.Count; i++)
                        {
                            Application.Dgn.ShowTransientBoundingRectangle(elementIDs[i], elementSecondaryIDs[i]);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure clears transients, resets the tracker and stops the timer so the
                // error is not reported on every tick; the next ShowTransient call restarts it.
                Application.Dgn.ClearAllTransients();
                rowTracker.Reset();

                ShowTransientTimer.Stop();
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Creates a bound text column whose Name and DataPropertyName are both mapping_name;
        /// data_type is a full type name such as "System.Int64" resolved with Type.GetType.
        /// </summary>
        internal void AddTextBoxColumn(string display, string mapping_name, string data_type, int width)
        {
            DataGridViewColumn column = new DataGridViewTextBoxColumn();
            column.Name = mapping_name;
            column.HeaderText = display;
            column.DataPropertyName = mapping_name;
            column.ValueType = System.Type.GetType(data_type);
            column.Width = width;
            DataGridViewCell cell = new DataGridViewTextBoxCell();
            cell.Style.BackColor = Color.Wheat;
            column.CellTemplate = cell;
            dataGridView1.Columns.Add(column);
        }

        /// <summary>
        /// Creates a two-state bound check box column; null values display as unchecked and the
        /// indeterminate state maps to false.
        /// </summary>
        internal void AddCheckBoxColumn(string display, string mapping_name, int width)
        {
            DataGridViewColumn column = new DataGridViewCheckBoxColumn();
            column.Name = mapping_name;
            column.HeaderText = display;
            column.Name = display;
            column.DataPropertyName = mapping_name;
            column.ValueType = System.Type.GetType("System.Boolean");
            column.Width = width;
            DataGridViewCheckBoxCell cell = new DataGridViewCheckBoxCell();
            cell.ThreeState = false;
            cell.FalseValue = false;
            cell.IndeterminateValue = false;
            cell.TrueValue = true;
            cell.Style.BackColor = Color.Wheat;
            cell.Style.NullValue = false;
            column.CellTemplate = cell;
            dataGridView1.Columns.Add(column);
        }

        private void m_windowContent_ContentCloseQuery(object sender, ContentCloseEventArgs e)
        {
            // Every close request freezes the display and clears the data, whether or not the
            // window is actually closed.
            FreezeDisplay();

            // If the close event is external, ignore it. (The Alt+F4 approach)
            // You can't actually close this or it will close when MicroStation closes.
            if (e.UserAction)
            {
                // A user close only hides the panel, so the form survives and can be shown again
                // later.
                e.CloseAction = ContentCloseAction.Hide;
            }
        }

        private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // This is required to instantiate a new version of the MainForm when using Show()
            Application.MainForm = null;

            // Clearing Application.MainForm first means the next request builds a fresh form
            // instead of reusing this disposed one.
            Dispose(true);
        }

        private void NewLink()
        {
           // Starts a link from scratch; NewLink(linkedFile) with a non-null argument reuses an
           // existing one.
           NewLink(null);
        }

        private void NewLink(LinkedFile linkedFile)
        {
            // Links can only be created for a design file inside a project folder.
            if (Application.ProjectRoot == "")
            {
                Application.ShowMessage("Current design file is not located in a project folder.");
            }
            else
            {
                // Settings are reloaded before defaults are read so values edited in the settings
                // forms are used.
                Application.Settings.Reload();
                if (linkedFile == null)
                {
                    // If it's a new link then set some default values.
                    linkedFile = Application.Dgn.CreateNewLinkedFile();
                    // Default settings level, group and text line limit, which SetUserDefaults may
                    // then override from the user's saved defaults.
                    linkedFile.SettingsLevel = "PELTELIN";
                    linkedFile.SettingsGroupName = "Standard";
                    linkedFile.TextMaxLines = Application.Settings.GetDefaultValue("Text/MaxLines");

                    // Apply the user defaults.
                    Application.Settings.SetUserDefaults(linkedFile);
                }

                // Cancel ends here without touching the annotation scale lock or starting any
                // command.
                DialogResult result = ShowLinkInfoForm(linkedFile);
                if (result == DialogResult.Cancel)
                {
                    return;
                }

                // Captured before the place command runs; PlacementCommandCleanup writes it back.
                savedAnnotationScaleLock = AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled;

                try
                {
                    // Start the place command.
                    if (linkedFile.Type == "XLS" || linkedFile.Type == "CSV")
                    {
                        PlaceTableCommand cmd = new PlaceTableCommand();
                        cmd.RunCommand(linkedFile);
                    }
                    else if (linkedFile.Type == "DOC")
                    {
                        PlaceWordCommand cmd = new PlaceWordCommand();
                        cmd.RunCommand(linkedFile);
                    }
                    else
                    {
                        PlaceTextCommand cmd = new PlaceTextCommand();
                        cmd.RunCommand(linkedFile);
                    }
                }
                catch (Exception e)
                {
                    // On failure to start, the lock is restored and MicroStation returns to its
                    // default command, since no placement callbacks will follow.
                    Application.ShowException(e);
                    PlacementCommandCleanup();
                    AddInMain.ComApp.CommandState.StartDefaultCommand();
                }
            }
        }

        /// <summary>
        /// Deletes only the link records of all selected rows after confirmation, leaving the
        /// placed graphics in the design file.
        /// </summary>
        private void DeleteLink()
        {
            try
            {
                List<long> ids = new List<long>();

                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    if (row.Selected)
                    {
                        long id = (long)row.Cells["ID"].Value;
                        ids.Add(id);
                    }
                }

                // Nothing selected means no prompt and no change.
                if (ids.Count <= 0)
                {
                    return;
                }

                string message = "This will delete the selected ";
                // Two selected rows give "This will delete the selected links but keep the design
                // file data."
                if (ids.Count == 1)
                {
                    message += "link";
                }
                else
                {
                    message += "links";
                }
                message += " but keep the design file data.\n\nAre you sure?";

                // OK/Cancel with Cancel as default, so pressing Enter does not delete.
                DialogResult result = Application.ShowUserPrompt(message, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2);
                if (result != DialogResult.OK)
                {
                    return;
                }

                for (int i = 0; i < ids.Count; i++)
                {
                    // Each ID is deleted in turn; an exception stops the loop, leaving earlier
                    // deletions done, and is reported below.
                    Application.Dgn.DeleteLink(ids[i]);
                }
            }
            catch (Exception exc)
            {
                Application.ShowException(exc);
            }
        }

        /// <summary>
        /// Same flow as DeleteLink, but also removes the graphics named by each row's SecondaryIDs.
        /// </summary>
        private void DeleteLinkAndGraphics()
        {
            try
            {
                List<long> ids = new List<long>();
                // Kept parallel with ids so index i pairs a row's ID with its own SecondaryIDs
                // string.
                List<string> secondaryIDs = new List<string>();

                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    if (row.Selected)
                    {
                        long id = (long)row.Cells["ID"].Value;
                        string sids = row.Cells["SecondaryIDs"].Value.ToString();
                        ids.Add(id);
                        secondaryIDs.Add(sids);
                    }
                }

                if (ids.Count <= 0)
                {
                    return;
                }

                string message = "This will delete the selected ";
                if (ids.Count == 1)
                {
                    message += "link";
                }
                else
                {
                    message += "links";
                }
                message += " and all associated graphics from the design file.\n\nAre you sure?";

                DialogResult result = Application.ShowUserPrompt(message, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2);
                if (result != DialogResult.OK)
                {
                    return;
                }

                for (int i = 0; i < ids.Count; i++)
                {
                    Application.Dgn.DeleteLinkAndGraphics(ids[i], secondaryIDs[i]);
                }
            }
            catch (Exception exc)
            {
                Application.ShowException(exc);
            }
        }

        /// <summary>
        /// Opens the link dialog modally on the given object and maps its SelectedOK flag to OK or
        /// Cancel.
        /// </summary>
        private DialogResult ShowLinkInfoForm(LinkedFile linkedFile)
        {
            // Setting should be reloaded because the first time the user opens the settings form
            // they could create unused object groups such as DataGroup or ParameterGroup.
            Application.Settings.Reload();
            // Reads the active model's plot scale before the dialog opens so it can show current
            // values.
            Application.Dgn.LoadPlotScaleFromActiveModel();

            LinkInfoForm linkInfoForm = new LinkInfoForm(linkedFile);
            linkInfoForm.ShowDialog(this);

            if (linkInfoForm.SelectedOK)
            {
                return DialogResult.OK;
            }
            else
            {
                return DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Edits the current row's link: shows the dialog, then writes the changes to the design
        /// file and the grid.
        /// </summary>
        private void ShowLinkInfoForm()
        {
            DataGridViewRow row = dataGridView1.CurrentRow;
            if (row == null)
            {
                return;
            }

            long id = 0;
            try
            {
                // A row without a numeric ID is ignored silently.
                id = (long)row.Cells["ID"].Value;
            }
            catch
            {
                return;
            }

            LinkedFile linkedFile = Application.Data.GetLinkedFile(id);
            if (linkedFile == null)
            {
                return;
            }

            // Captured before the dialog because the dialog edits the same LinkedFile object, so
            // the old path must be saved first.
            string srcStr = linkedFile.SourcePath.Trim().ToUpper();

            DialogResult result = ShowLinkInfoForm(linkedFile);
            if (result == DialogResult.Cancel)
            {
                return;
            }

            savedAnnotationScaleLock = AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled;

            try
            {
                // Compare source paths without case sensitivity.
                string newSrcStr = linkedFile.SourcePath.Trim().ToUpper();
                bool wasRelinked = false;
                if (srcStr != newSrcStr)
                {
                    wasRelinked = true;
                }

                // The relinked flag tells the update that the source changed; afterwards the bound
                // row is replaced and rows recolored.
                Application.Dgn.UpdateLinkedFileDgnData(linkedFile, wasRelinked, true);
                Application.Data.UpdateRow(id, linkedFile);
                UpdateDisplay(false);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }

            // Runs whether or not the update threw, restoring the lock and returning MicroStation
            // to its default command.
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = savedAnnotationScaleLock;

            AddInMain.ComApp.CommandState.StartDefaultCommand();
        }

        /// <summary>
        /// Opens the user settings dialog modally on freshly reloaded settings; errors are shown,
        /// not thrown.
        /// </summary>
        private void ShowUserSettingsForm()
        {
            // Setting should be reloaded because the first time the user opens the settings form
            // they could create unused object groups such as DataGroup or ParameterGroup.
            try
            {
                Application.Settings.Reload();
                UserSettingsForm frm = new UserSettingsForm();
                frm.ShowDialog(this);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Same pattern as ShowUserSettingsForm for the project settings dialog.
        /// </summary>
        private void ShowProjectSettingsForm()
        {
            // Setting should be reloaded because the first time the user opens the settings form
            // they could create unused object groups such as DataGroup or ParameterGroup.
            try
            {
                Application.Settings.Reload();
                ProjectSettingsForm frm = new ProjectSettingsForm();
                frm.ShowDialog(this);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Zooms the view to the current row's element and its secondary elements; failures are
        /// reported.
        /// </summary>
        private void FitView()
        {
            try
            {
                // Get the linked file ID corresponding to the selected cell.
                DataGridViewRow row = dataGridView1.CurrentRow;
                if (row == null)
                {
                    return;
                }
                long id = (long)row.Cells["ID"].Value;
                string secondaryIDs = row.Cells["SecondaryIDs"].Value.ToString();

                Application.Dgn.FitView(id, secondaryIDs);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Opens the current row's source file via beltalor.AssemblyHelper.RunProgram with no
        /// arguments after checking project folder and file existence.
        /// </summary>
        private void OpenSource()
        {
            try
            {
                if (Application.ProjectRoot == "")
                {
                    Application.ShowMessage("Current design file is not located in a project folder.");
                    return;
                }

                // Get the absolute path corresponding to the selected cell.
                DataGridViewRow row = dataGridView1.CurrentRow;
                if (row == null)
                {
                    return;
                }

                string absolutePath = row.Cells["AbsolutePath"].Value.ToString();
                if (!System.IO.File.Exists(absolutePath))
                {
                    Application.ShowMessage("File not found:\n\n" + absolutePath);
                    return;
                }

                beltalor.AssemblyHelper.RunProgram(absolutePath, "", false);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        /// <summary>
        /// Re-runs the design-file update for every selected link, keeping the form disabled
        /// throughout and restoring the annotation lock at the end.
        /// </summary>
        private void UpdateLinkGraphics()
        {
            this.Enabled = false;
            savedAnnotationScaleLock = AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled;

            try
            {
                Application.Settings.Reload();
                Application.Dgn.LoadPlotScaleFromActiveModel();

                List<long> selectedLinkIDs = new List<long>();
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    if (row.Selected)
                    {
                        long id = (long)row.Cells["ID"].Value;
                        selectedLinkIDs.Add(id);
                    }
                }

                if (selectedLinkIDs.Count > 0)
                {
                    // Selection is cleared because each update may rebuild the grid rows, so
                    // selection is rebuilt by ID instead of kept.
                    dataGridView1.ClearSelection();
                    List<long> elementIDsForSelectedLinkIDs = new List<long>();
                    foreach (long selectedLinkID in selectedLinkIDs)
                    {
                        try
                        {
                            LinkedFile lf = Application.Data.GetLinkedFile(selectedLinkID);
                            if (lf != null)
                            {
                                // Select the row corresponding to the link that is going to be updated.
                                // We need to select the row of the link argument because the selection
                                // may change as UpdateLinkedFileDgnData() refreshes and re-fetches the link table data.
                                foreach (DataGridViewRow row in dataGridView1.Rows)
                                {
                                    // Only the link being updated is selected while its update
                                    // runs.
                                    if ((long)row.Cells["ID"].Value == selectedLinkID)
                                    {
                                        dataGridView1.ClearSelection();
                                        row.Selected = true;
                                        break;
                                    }
                                }

                                Application.Dgn.UpdateLinkedFileDgnData(lf, false, true);

                                // ElementID is read after the update and used below to select rows
                                // again.
                                elementIDsForSelectedLinkIDs.Add(lf.ElementID);
                            }
                        }
                        catch { }
                    }

                    // Clear and re-select the rows after re-fetch
                    dataGridView1.ClearSelection();
                    foreach (DataGridViewRow row in dataGridView1.Rows)
                    {
                        try
                        {
                            foreach (long selectedLinkElementID in elementIDsForSelectedLinkIDs)
                            {
                                // A row is re-selected when its ID matches any collected
                                // ElementID.
                                if ((long)row.Cells["ID"].Value == selectedLinkElementID)
                                {
                                    row.Selected = true;
                                    break;
                                }
                            }
                        }
                        catch { }
                    }
                }
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }

            // Runs after both success and failure, so the form is never left disabled by an
            // exception.
            AddInMain.ComApp.ActiveSettings.AnnotationScaleEnabled = savedAnnotationScaleLock;
            this.Enabled = true;
        }

        /// <summary>
        /// Flips the lock state of the current row's link and its secondary elements, then asks the
        /// application to refresh the main form.
        /// </summary>
        private void ToggleLinkDataLocked()
        {
            try
            {
                // Get the linked file ID corresponding to the selected cell.
                DataGridViewRow row = dataGridView1.CurrentRow;
                if (row == null)
                {
                    return;
                }
                long id = (long)row.Cells["ID"].Value;
                string secondaryIDs = row.Cells["SecondaryIDs"].Value.ToString();

                Application.Dgn.ToggleLinkDataLocked(id, secondaryIDs);

                Application.UpdateMainForm(false);
            }
            catch (Exception ex)
            {
                Application.ShowException(ex);
            }
        }

        #region Toolbar Events

        /// <summary>
        /// Toolbar buttons and context-menu items call the same methods, so a change to e.g.
        /// DeleteLink affects both.
        /// </summary>
        private void btnNewLink_Click(object sender, System.EventArgs e)
        {
            NewLink();
        }
        private void btnDeleteLink_Click(object sender, System.EventArgs e)
        {
            DeleteLink();
        }
        private void btnDeleteLinkAndGraphics_Click(object sender, System.EventArgs e)
        {
            DeleteLinkAndGraphics();
        }
        private void btnLinkInfo_Click(object sender, System.EventArgs e)
        {
            ShowLinkInfoForm();
        }
        private void btnUserSettings_Click(object sender, System.EventArgs e)
        {
            ShowUserSettingsForm();
        }
        private void btnProjectSettings_Click(object sender, System.EventArgs e)
        {
            ShowProjectSettingsForm();
        }

        #endregion
        #region DataGrid ContextMenu Events
        /// <summary>
        /// Context-menu handlers; items disabled in dataGridView1_MouseUp never reach these.
        /// </summary>
        private void contextMenu_openSource(object sender, EventArgs e)
        {
            OpenSource();
        }
        private void contextMenu_updateNow(object sender, EventArgs e)
        {
            UpdateLinkGraphics();
        }
        private void contextMenu_fitView(object sender, EventArgs e)
        {
            FitView();
        }
        private void contextMenu_lockToggle(object sender, EventArgs e)
        {
            ToggleLinkDataLocked();
        }
        private void contextMenu_deleteLink(object sender, EventArgs e)
        {
            DeleteLink();
        }
        private void contextMenu_deleteLinkAndGraphics(object sender, EventArgs e)
        {
            DeleteLinkAndGraphics();
        }
        private void contextMenu_properties(object sender, EventArgs e)
        {
            // Properties opens the same dialog as the Link Information toolbar button.
            ShowLinkInfoForm();
        }
        private void contextMenu_createLink(object sender, EventArgs e)
        {
            // Add creates a new link, ignoring the row that was right-clicked.
            NewLink();
        }
        #endregion
    }
}
