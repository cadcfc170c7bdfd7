/*
 * Presents EC instances in an editable grid, one row per parent instance. The data comes from an
 * IECGridPropertyEditorController, and a toolbar, a context menu and an optional categorized
 * property pane sit alongside the grid. AddItem records each parent instance and its related
 * instances in InstanceData and starts a 1 ms timer. The timer tick raises BeforeGridUpdate and
 * then calls ReloadGridItems, which reloads the observer's model and puts back the sort order,
 * selection and current cell. The first AddItem runs SetupGrid, which builds the column
 * definitions from the classes the controller reports and creates the grid, adapter, observer and
 * menu controller together. Column layout is read from and written to an XML settings file. A
 * separate plain DataGridView mode, built by AddColumn and AddRow, shares the toolbar and the
 * delete path.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Bentley.EC.Controls;
using Bentley.EC.Presentation;
using Bentley.EC.Presentation.View;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using Bentley.ECObjects;
using System.Reflection;
using Bentley.UI;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ResourceManager;
namespace Bentley.RalmeNo.UI.Controls
    {
    public partial class ECGridPropertyEditor : UserControl, IECPresentationFilter
        {
        #region Data Members

        /// <summary>
        /// Raised from the show/hide button click with the pane's new visibility and the width
        /// remembered when the pane was last hidden.
        /// </summary>
        public delegate void ShowHidePropertiesEventHandler (object sender, ShowHidePropertiesEventArgs e);

        /// <summary>
        /// Raised after the controller reports the new rule state from its activate/deactivate
        /// handler, and before the button image is updated.
        /// </summary>
        public delegate void ActivateDeactivateRuleEventHandler (object sender, ActivateDeactivateRuleEventArgs e);

        /// <summary>
        /// Raised on every reload timer tick before the grid reloads; a handler that sets Cancel
        /// leaves the grid showing its previous contents until some other change starts the timer
        /// again.
        /// </summary>
        public delegate void BeforeGridUpdateEventHandler (object sender, BeforeGridUpdateEventArgs e);

        /// <summary>
        /// Created once by SetupGrid on the first AddItem. ClearItems, the observer branch of
        /// DeleteEntries and Dispose dispose it and set it to null. Several public accessors below
        /// index into its Grid without a null check.
        /// </summary>
        private ECGridControl m_ecGrid;
        /// <summary>
        /// Built over m_contentGroup and the ParentInstances list held in m_instanceData, so
        /// instances added to that list later appear on the next ReloadModel. It is non-null only
        /// while m_observer is also set, which ApplyGridSettings relies on.
        /// </summary>
        private InMemoryContentModelAdapter m_adapter;
        /// <summary>
        /// Binds the adapter to m_ecGrid. It supplies selected indices, the sort order and the
        /// mapping from a grid row to its LightweightInstance.
        /// </summary>
        private ECGridContentModelObserver m_observer;
        /// <summary>
        /// Held only so that its cell and column menu events can be subscribed and later
        /// unsubscribed.
        /// </summary>
        private ContentModelControllerGrid m_controller;
        /// <summary>
        /// Holds the column definitions (FieldDisplayInfos). HideColumns, ShowColumns and
        /// SetColumnHeaderName edit these entries in place and then request a reload.
        /// </summary>
        private ContentGroup m_contentGroup;
        /// <summary>
        /// Four parallel lists, one entry per parent instance. InstanceData is a struct whose
        /// fields are list references, so the adapter and this field share the same ParentInstances
        /// list until the field is replaced.
        /// </summary>
        private InstanceData m_instanceData = new InstanceData (true);
        /// <summary>
        /// Plain DataGridView used by AddColumn and AddRow. When it exists, DeleteEntries works on
        /// it instead of the EC grid.
        /// </summary>
        private DataGridView m_grid;
        /// <summary>
        /// Set during ReloadGridItems so that row-enter events caused by the reload itself are not
        /// passed on as user selections.
        /// </summary>
        private bool m_skipEvents;
        /// <summary>
        /// Holds the InstanceData of the rows copied by CopyData. Null means there is nothing to
        /// paste; PasteData hands the array to the controller and clears it.
        /// </summary>
        private object[] m_copiedObjects;
        /// <summary>
        /// A Windows Forms timer with a 1 ms interval, so a reload runs on the UI message loop
        /// after the current handler returns. Several Start calls before it fires still produce a
        /// single tick, because the tick stops the timer first.
        /// </summary>
        private Timer m_reloadTimer = new Timer ();
        /// <summary>
        /// Source of data and receiver of every user action. It is set to null when the parent form
        /// closes.
        /// </summary>
        private IECGridPropertyEditorController m_ecGridController;
        /// <summary>
        /// Created only when ShowHideExtendedProperties or All is among the flags given to the
        /// constructor.
        /// </summary>
        private CatagorisedECControlCollection m_propGrid;
        /// <summary>
        /// Captured each time the pane is hidden. It stays 0 until the pane has been hidden at
        /// least once.
        /// </summary>
        private int m_propPaneWidth;
        /// <summary>
        /// Records the column of the most recently clicked cell.
        /// </summary>
        private int m_columnIndex;
        /// <summary>
        /// The full flag set from the constructor, applied by SetupToolbar once the first item or
        /// row arrives; until then only Add (and possibly ActivateDeactivateRule) applies.
        /// </summary>
        private ToolButtonFlags m_enabledToolButtonFlags;
        /// <summary>
        /// A null or empty value turns off loading and saving of settings and the form-closing hook
        /// set up in OnCreateControl.
        /// </summary>
        string m_settingsFilename;
        /// <summary>
        /// Read only by SetupGrid; a null or empty list admits every property. A change takes
        /// effect the next time columns are built.
        /// </summary>
        IList<string> m_propertyNamesToDisplay;
        /// <summary>
        /// Read only by SetupGrid after the include check; a null or empty list hides nothing.
        /// </summary>
        IList<string> m_propertyNamesToHide;

        /// <summary>
        /// Key names inside each column's section of the XML settings file; the section name is the
        /// column's FieldDisplayInfo.Name.
        /// </summary>
        private const string COLUMN_INDEX = "Index";
        private const string COLUMN_WIDTH = "Width";
        private const string COLUMN_VISIBLE = "Visible";
        private const string COLUMN_DISPLAYLABEL = "Label";
        private const string COLUMN_SORTED = "Sorted";
        /// <summary>
        /// Values of the Sorted key. When loading, only the Ascending and Descending values add a
        /// sort field; None is skipped.
        /// </summary>
        private const string SORT_ASCENDING = "Ascending";
        private const string SORT_DESCENDING = "Descending";
        private const string SORT_NONE = "None";

        #endregion

        #region Events

        public event ShowHidePropertiesEventHandler ShowHideProperties;

        public event ActivateDeactivateRuleEventHandler ActivateDeactivateRule;

        public event BeforeGridUpdateEventHandler BeforeGridUpdate;

        #endregion


        #region Constructors

        /// <summary>
        /// Subscribes to the controller's change events first and then builds the designer
        /// controls. While the grid is still empty the toolbar enables only Add, plus the rule
        /// button when that flag is present. The property pane is given this control as its
        /// presentation filter, so pane filtering reaches the controller through FilterProperty.
        /// </summary>
        public ECGridPropertyEditor (IECGridPropertyEditorController ecGridController, ToolButtonFlags enabledToolButtons)
            {
            m_ecGridController = ecGridController;

            // Both controller events only start the reload timer. They are unsubscribed in
            // ParentForm_FormClosing.
            this.m_ecGridController.ObjectSpaceChanged += new ObjectSpaceChangedHandler(m_ecGridController_ObjectSpaceChanged);
            this.m_ecGridController.UndoRedoFinished += new EventHandler(m_ecGridController_UndoRedoFinished);

            m_enabledToolButtonFlags = enabledToolButtons;
            InitializeComponent ();

            // ActivateDeactivateRule is kept in the early toolbar setup so that the rule button
            // can replace the instant-updates button from the start.
            if ((enabledToolButtons & ToolButtonFlags.ActivateDeactivateRule) == ToolButtonFlags.ActivateDeactivateRule)
                {
                SetupToolbar (ToolButtonFlags.Add | ToolButtonFlags.ActivateDeactivateRule);
                }
            else
                {
                SetupToolbar (ToolButtonFlags.Add);
                }

            SetupPropertyPane (this, enabledToolButtons);

            // A 1 ms interval makes the reload run as soon as the message loop is free.
            m_reloadTimer.Interval = 1;
            m_reloadTimer.Tick += new EventHandler (m_reloadTimer_Tick);
            }

        /// <summary>
        /// Defers the reload to the timer, so a burst of object-space changes results in one
        /// reload.
        /// </summary>
        private void m_ecGridController_ObjectSpaceChanged(object source, EventArgs e)
            {
            this.m_reloadTimer.Enabled = true;
            }

        private void m_ecGridController_UndoRedoFinished(object sender, EventArgs e)
            {
            m_reloadTimer.Enabled = true;
            }

		public IObjectSpace ActiveObjectSpace
			{
			// Reads through to the controller on each access.
			get { return m_ecGridController.ActiveObjectSpace; }
			}

        /// <summary>
        /// Runs the settings-file constructor, and through it the base constructor, before applying
        /// these flags. SetToolButtonStates sets the Enabled state of the buttons and hides the
        /// toolbar when None is present. The first AddItem or AddRow later reapplies
        /// enabledToolButtons through SetupToolbar.
        /// </summary>
        public ECGridPropertyEditor (IECGridPropertyEditorController ecGridController, ToolButtonFlags visibleToolButtons, ToolButtonFlags enabledToolButtons, string saveSettingsFilename)
            : this (ecGridController, enabledToolButtons, saveSettingsFilename)
            {
            this.SetToolButtonStates (visibleToolButtons);
            }

        /// <summary>
        /// Stores the settings file name after the base constructor has run. The name is first used
        /// in OnCreateControl.
        /// </summary>
        public ECGridPropertyEditor (IECGridPropertyEditorController ecGridController, ToolButtonFlags enabledToolButtonFlags, string saveSettingsFilename)
            : this (ecGridController, enabledToolButtonFlags)
            {
            m_settingsFilename = saveSettingsFilename;
            }

        /// <summary>
        /// Stores the list by reference; later changes to the caller's list are seen by the next
        /// SetupGrid.
        /// </summary>
        public void SetColumnIncludeFilter (IList<string> propertyNamesToDisplay)
            {
            m_propertyNamesToDisplay = propertyNamesToDisplay;
            }

        /// <summary>
        /// Stores the list by reference and applies it the same way as the include filter, after
        /// the include check.
        /// </summary>
        public void SetColumnExcludeFilter (IList<string> propertyNamesToHide)
            {
            m_propertyNamesToHide = propertyNamesToHide;
            }


        /// <summary>
        /// Re-shows the parent form that NewEntry hid. When no parent instance is held yet, the
        /// full toolbar is enabled, the columns and grid are built from this object, and saved
        /// settings are applied. An IECInstance is stored as its own parent with an empty
        /// related-instance list. Any other object is resolved by the controller into a parent
        /// instance and its related instances. A parent whose InstanceId is already held is skipped
        /// without a reload.
        /// </summary>
        public void AddItem (object ecObject)
            {
            ShowHideParentForm (false);
            // Zero parents means either the first item or a state left by ClearItems or
            // DeleteEntries, and each of these needs the grid rebuilt.
            if (m_instanceData.ParentInstances.Count == 0)
                {
                SetupToolbar (m_enabledToolButtonFlags);
                SetupGrid (ecObject);
                ApplyGridSettings ();
                }


            bool doReload = false;
            IECInstance parentIECInstance = ecObject as IECInstance;

            // A direct instance has no related instances to list, so an empty ECInstanceList keeps
            // the four InstanceData lists the same length.
            if (parentIECInstance != null)
                {
                if (!m_instanceData.Contains (parentIECInstance))
                    {
                    ECInstanceList allInstances = new ECInstanceList ();
                    m_instanceData.Add (parentIECInstance, allInstances);
                    doReload = true;
                    }
                }
            else
                {
                IList<IECClass> ecClassList = new List<IECClass> ();
                ECInstanceList allInstances;
                // The class list filled here is not kept; SetupGrid makes its own call to obtain
                // the classes for the columns.
                IECInstance parentInstance = m_ecGridController.GetPropertiesForECGrid (ecObject, ecClassList, out allInstances);
                if (!m_instanceData.Contains (parentInstance))
                    {
                    m_instanceData.Add (parentInstance, allInstances);
                    doReload = true;
                    }
                }

            // The reload runs on the timer, so several AddItem calls in one handler lead to one
            // reload.
            if (doReload)
                {
                m_reloadTimer.Start ();
                }
            }

        /// <summary>
        /// Evaluated lazily: the controller is called for each parent only as the caller
        /// enumerates. The foreach casts each stored parent to LightweightInstance.
        /// </summary>
        public IEnumerable<object> GetAllObjects ()
            {
            foreach (LightweightInstance parentInstance in m_instanceData.ParentInstances)
                {
                yield return m_ecGridController.GetObject (parentInstance);
                }
            }

        /// <summary>
        /// Returns the raw InstanceData of each selected row rather than the controller-mapped
        /// object that GetVisibleObjects returns. The list is empty when there is no observer. Rows
        /// whose instance is not a LightweightInstance are left out.
        /// </summary>
        public List<object> GetSelectedObjects ()
            {
            List<object> selectedObjects = new List<object> ();

            if (m_observer != null)
                {
                if (m_observer.SelectedIndices != null)
                    {
                    foreach (int index in m_observer.SelectedIndices)
                        {
                        LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
                        if (lw != null)
                            {
                            selectedObjects.Add (lw.InstanceData);
                            }
                        }
                    }
                }

            return selectedObjects;
            }

        /// <summary>
        /// Walks grid rows 0 to RowCount−1, so the objects come out in the current sorted display
        /// order. Being an iterator, it reads RowCount again at each step of the enumeration.
        /// </summary>
        public IEnumerable<object> GetVisibleObjects ()
            {
			if (m_ecGrid != null)
				{								
				if (m_observer != null)
					{
					int index = 0;

					while (index < m_ecGrid.Grid.RowCount)
						{
						LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
						if (lw != null)
							{
							yield return m_ecGridController.GetObject (lw);
							}
						index++;
						}
					}
				
				}
			}

        /// <summary>
        /// Returns −1 when the EC grid has not been built, which callers can tell apart from a
        /// built grid with 0 rows.
        /// </summary>
        public int GetRowCount ()
            {
            if (m_ecGrid != null && m_observer != null)
                {
                return m_ecGrid.Grid.RowCount;
                }
            return -1;
            }

        /// <summary>
        /// rowIndex must be a valid row of the EC grid; it is used directly as an index into Rows.
        /// </summary>
        public int GetColCount (int rowIndex)
            {
            if (m_ecGrid != null && m_observer != null)
                {
                return m_ecGrid.Grid.Rows[rowIndex].Cells.Count;
                }
            return -1;
            }

        /// <summary>
        /// Returns the column's position among visible columns, counting only the visible fields
        /// before the match. Example: fields A (visible), B (hidden), C (visible) and name "C": A
        /// raises vis to 1, B is skipped, so the result is 1. Returns −1 when there is no adapter
        /// or no field has that name.
        /// </summary>
        public int GetColIndexFromName (string name)
            {
            if (m_adapter != null)
                {
                int vis = 0;
                for (int i = 0; i < m_adapter.ContentGroup.FieldDisplayInfos.Count; i++)
                    {
                    if (name == m_adapter.ContentGroup.FieldDisplayInfos[i].Name)
                        {
                        return vis;
                        }

                    if (m_adapter.ContentGroup.FieldDisplayInfos[i].Visible)
                        vis++;
                    }
                }
            return -1;
            }

        /// <summary>
        /// Bounds-checks the index against the EC grid's columns and returns the column's Name,
        /// which is the property name. Any out-of-range index gives String.Empty.
        /// </summary>
        public string GetColumnPropertyName (int columnIndex)
            {
            if (columnIndex >= 0 && columnIndex < m_ecGrid.Grid.ColumnCount)
                {
                return m_ecGrid.Grid.Columns[columnIndex].Name;
                }
            return String.Empty;
            }

        /// <summary>
        /// Neither index is checked, and the cell's Value must be non-null because ToString is
        /// called on it directly.
        /// </summary>
        public string GetValueAtRowCol (int rowIndex, int colIndex)
            {
            return m_ecGrid.Grid.Rows[rowIndex].Cells[colIndex].Value.ToString ();
            }

        /// <summary>
        /// Maps a grid row to the controller's domain object. Returns null when no grid or observer
        /// exists, or when the row's instance is not a LightweightInstance.
        /// </summary>
        public object GetObjectAtRowIndex (int index)
            {
            if (m_ecGrid != null && m_observer != null)
                {
                LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
                if (lw != null)
                    {
                    return m_ecGridController.GetObject (lw);
                    }
                }
            return null;
            }

        /// <summary>
        /// The style accessors index the EC grid directly, so the grid must exist and the indices
        /// must be in range. A style set here applies until the grid is rebuilt.
        /// </summary>
        public DataGridViewCellStyle GetCellStyleAtRowCol (int rowIndex, int colIndex)
            {
            return m_ecGrid.Grid.Rows[rowIndex].Cells[colIndex].Style;
            }

        public void SetCellStyleAtRowCol (int rowIndex, int colIndex, DataGridViewCellStyle style)
            {
            m_ecGrid.Grid.Rows[rowIndex].Cells[colIndex].Style = style;
            }

        /// <summary>
        /// Header styles are stored per column on its HeaderCell, separately from the cell styles.
        /// </summary>
        public DataGridViewCellStyle GetHeaderStyleAtCol (int colIndex)
            {
            return m_ecGrid.Grid.Columns[colIndex].HeaderCell.Style;
            }

        public void SetHeaderStyleAtCol (int colIndex, DataGridViewCellStyle style)
            {
            m_ecGrid.Grid.Columns[colIndex].HeaderCell.Style = style;
            }

        /// <summary>
        /// Returns the control to the state it had before any AddItem. Every list is emptied, event
        /// handlers are removed, and the observer and EC grid are disposed and set to null. The
        /// next AddItem sees zero parents and rebuilds everything. The plain DataGridView is left
        /// untouched; ClearRows handles that one.
        /// </summary>
        public void ClearItems ()
            {
            // Clear runs before the struct is replaced because the old adapter still refers to the
            // same ParentInstances list; clearing it empties what that adapter sees.
            m_instanceData.Clear ();
            m_instanceData = new InstanceData (true);
            if (m_observer != null)
                {
                // The observer handlers are removed before Dispose so that a disposed observer
                // cannot call back into this control.
                m_observer.ColumnLayoutChanged -= m_observer_ColumnLayoutChanged;
                m_observer.OnRenameColumn -= new ECGridContentModelObserver.RenameColumnDelegate (m_observer_OnRenameColumn);
                m_observer.Dispose ();
                m_observer = null;
                }
            if (m_ecGrid != null)
                {
                // Removal works with new delegate instances because delegate equality compares the
                // target and the method.
                m_ecGrid.Grid.PreviewKeyDown -= new PreviewKeyDownEventHandler (Grid_PreviewKeyDown);
                m_ecGrid.Grid.KeyUp -= new KeyEventHandler (Grid_KeyUp);
                m_ecGrid.Grid.RowEnter -= new DataGridViewCellEventHandler (Grid_RowEnter);
                m_ecGrid.Grid.CellClick -= new DataGridViewCellEventHandler (Grid_CellClick);
                m_ecGrid.Grid.CellEndEdit -= new DataGridViewCellEventHandler (Grid_CellEndEdit);
                m_ecGrid.Dispose ();
                m_ecGrid = null;
                }
            if (m_controller != null)
                {
                // The menu controller's handlers are removed, and it is released only by setting
                // the field to null.
                m_controller.CellMenuRequested -= CellMenuRequested;
                m_controller.ColumnMenuRequested -= ColumnMenuRequested;

                m_controller = null;
                }
            m_contentGroup = null;
            m_copiedObjects = null;
            m_adapter = null;
            }

        /// <summary>
        /// Affects only the plain grid; row tags are removed along with the rows.
        /// </summary>
        public void ClearRows ()
            {
            if (m_grid != null && m_grid.Rows != null)
                {
                m_grid.Rows.Clear ();
                }
            }

        public void DeleteItems ()
            {
            DeleteEntries ();
            }

        /// <summary>
        /// Inserts before the last two toolbar items. With the eight designer buttons that is index
        /// 6, ahead of the rule button and the show/hide button.
        /// </summary>
        public ToolStripItem AddToolbarItem (string imageResourceName, string toolTipText, EventHandler onClickEventHandler)
            {
            return AddToolbarItem (imageResourceName, toolTipText, toolStripButtons.Items.Count - 2, onClickEventHandler);
            }

        /// <summary>
        /// Makes the toolbar visible first, because the None flag may have hidden it. The button's
        /// image comes from NamedImageManager by resource name. The returned item lets the caller
        /// change it later.
        /// </summary>
        public ToolStripItem AddToolbarItem (string imageResourceName, string toolTipText, int locationIndex, EventHandler onClickEventHandler)
            {
            if (!toolStripButtons.Visible)
                {
                toolStripButtons.Visible = true;
                }
            ToolStripItem item = toolStripButtons.Items.Add ("", NamedImageManager.Instance.GetImage (imageResourceName), onClickEventHandler);
            item.ToolTipText = toolTipText;
            toolStripButtons.Items.Insert (locationIndex, item);
            return item;
            }

        public void AddToolbarSeparator (int locationIndex)
            {
            // locationIndex is a position in toolStripButtons.Items, counting every button and
            // separator already present.
            toolStripButtons.Items.Insert (locationIndex, new ToolStripSeparator ());
            }

        public void AddToolbarSeparator ()
            {
            // Count − 1 places the separator just before the current last item.
            AddToolbarSeparator (toolStripButtons.Items.Count - 1);
            }

        /// <summary>
        /// When shown, the grid panel docks left so the splitter and the property pane can share
        /// the width. When hidden, the grid panel fills the control and the pane's width is
        /// remembered for the ShowHideProperties event. The button image always shows the action
        /// the next click will perform.
        /// </summary>
        public void SetShowHidePropertiesState (bool show)
            {
            if (show)
                {
                panelControl.Dock = DockStyle.Left;
                splitterGridProperties.Visible = true;
                panelPropertyPane.Visible = true;
                toolStripButtonShowHideProperties.Image = NamedImageManager.Instance.GetImage ("HideOptionsHorizontal");
                }
            else
                {
                splitterGridProperties.Visible = false;
                panelPropertyPane.Visible = false;
                panelControl.Dock = DockStyle.Fill;
                toolStripButtonShowHideProperties.Image = NamedImageManager.Instance.GetImage ("ShowOptionsHorizontal");
                m_propPaneWidth = panelPropertyPane.Width;
                }
            }

        /// <summary>
        /// The image and tooltip describe the opposite action: an active rule shows the deactivate
        /// image.
        /// </summary>
        public void SetActivateDeactivateRuleState (bool activate)
            {
            if (activate)
                {
                toolStripButtonActivateDeactivateRule.Image = NamedImageManager.Instance.GetImage ("Civil_Geometry_DeactivateRules");
                toolStripButtonActivateDeactivateRule.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("LockDeactivateRule");
                }
            else
                {
                toolStripButtonActivateDeactivateRule.Image = NamedImageManager.Instance.GetImage ("Civil_Geometry_ActivateRules");
                toolStripButtonActivateDeactivateRule.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("UnlockActivateRule");
                }
            }

        /// <summary>
        /// First call creates a read-only plain DataGridView with no user-added row, puts it in
        /// panelGrid and hides the no-items label. Each call spreads the width evenly over all
        /// columns as (grid width − 10) / column count. Example: a 310 px grid with 3 columns gives
        /// 100 px per column.
        /// </summary>
        public void AddColumn (string title, DataGridViewSelectionMode selectionMode)
            {
            if (m_grid == null)
                {
                m_grid = new DataGridView ();
                m_grid.RowHeadersVisible = true;
                m_grid.SelectionMode = selectionMode;
                m_grid.Dock = DockStyle.Fill;
                m_grid.ReadOnly = true;
                m_grid.RowEnter += new DataGridViewCellEventHandler (m_grid_RowEnter);
                m_grid.AllowUserToAddRows = false;
                panelGrid.Controls.Add (m_grid);
                labelNoItems.Visible = false;
                }
            m_grid.Columns.Add (title, title);
            int width = (m_grid.Width - 10) / m_grid.Columns.Count;
            foreach (DataGridViewColumn col in m_grid.Columns)
                {
                col.Width = width;
                }
            }


        /// <summary>
        /// Does nothing before the first AddColumn. A row whose associatedEntity is already the Tag
        /// of an existing row is skipped. The string array is passed as the object array of
        /// Rows.Add, so each string fills one cell in order. The first row enables the full
        /// toolbar. The Tag is what GetSelectedRows returns and what DeleteEntries passes to the
        /// controller.
        /// </summary>
        public void AddRow (object associatedEntity, params string[] values)
            {
            if (m_grid != null)
                {
                foreach (DataGridViewRow row in m_grid.Rows)
                    {
                    // Both sides are typed object, so == compares references; an equal but
                    // distinct object still adds a row.
                    if (associatedEntity == row.Tag)
                        {
                        return;
                        }
                    }
                int index = m_grid.Rows.Add (values);
                if (index == 0)
                    {
                    SetupToolbar (m_enabledToolButtonFlags);
                    }

                m_grid.Rows[index].Tag = associatedEntity;
                }
            }

        /// <summary>
        /// Called from the plain grid's RowEnter. Overrides that keep the controller notified
        /// should call the base.
        /// </summary>
        public virtual void OnRowSelected (int index)
            {
            m_ecGridController.OnRowSelected (index);
            }

        /// <summary>
        /// Called after each reload driven by m_reloadTimer, including reloads requested by
        /// HideColumns, ShowColumns and ApplyGridSettings. A BeforeGridUpdate cancel skips it.
        /// </summary>
        public virtual void OnGridItemsReloaded ()
            {
            }

        /// <summary>
        /// get selected objects in the grid.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<object> GetSelectedRows ()
            {
            // Works only on the plain grid and yields the Tags of selected rows in row-index
            // order. It yields nothing when the plain grid was never created.
            if (m_grid != null)
                {
                for (int i = 0; i < m_grid.RowCount; i++)
                    {
                    DataGridViewRow row = m_grid.Rows[i];
                    if (row.Selected)
                        {
                        yield return row.Tag;
                        }
                    }
                }
            }
        #endregion

        #region Internal methods

        /// <summary>
        /// The All flag alone also enables the pane. Otherwise the show/hide button is hidden, the
        /// splitter and pane are removed from the control, and the grid panel fills the space.
        /// </summary>
        private void SetupPropertyPane (IECPresentationFilter presentationFilter, ToolButtonFlags enabledToolButtonFlags)
            {
            if ((enabledToolButtonFlags & ToolButtonFlags.ShowHideExtendedProperties) == ToolButtonFlags.ShowHideExtendedProperties
                || (enabledToolButtonFlags & ToolButtonFlags.All) == ToolButtonFlags.All)
                {
                // The pane is given both this control and the presentation filter; the constructor
                // passes this control for both.
                m_propGrid = new ECGridCategorizedECControlCollection (this, presentationFilter);

                panelPropertyPane.Controls.Add (m_propGrid);
                m_propGrid.AutoResizeColumns = true;
                m_propGrid.Padding = new Padding (0, 3, 3, 3);
                m_propGrid.Dock = DockStyle.Fill;
                m_propGrid.Visible = true;
                toolStripButtonShowHideProperties.Visible = true;
                }
            else
                {
                toolStripButtonShowHideProperties.Visible = false;
                Controls.Remove (splitterGridProperties);
                Controls.Remove (panelPropertyPane);
                panelControl.Dock = DockStyle.Fill;
                }
            }

        /// <summary>
        /// Sets the images and localized tooltips on every call, which happens at construction, on
        /// the first AddItem and on the first AddRow. It then right-aligns the show/hide button and
        /// applies the enabled states.
        /// </summary>
        private void SetupToolbar (ToolButtonFlags enabledToolButtonFlags)
            {
            toolStripButtonNew.Image = NamedImageManager.Instance.GetImage ("New");
            toolStripButtonNew.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("AddNew");
            toolStripButtonDelete.Image = NamedImageManager.Instance.GetImage ("Delete");
            toolStripButtonDelete.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("Delete");
            toolStripButtonCopy.Image = NamedImageManager.Instance.GetImage ("ClipboardCopy");
            toolStripButtonCopy.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("Copy");
            toolStripButtonPaste.Image = NamedImageManager.Instance.GetImage ("ClipboardPaste");
            toolStripButtonPaste.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("Paste");
            toolStripButtonInteractiveSelection.Image = NamedImageManager.Instance.GetImage ("Interactive");
            toolStripButtonInteractiveSelection.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("InteractiveEdit");
            toolStripButtonInstantUpdates.Image = NamedImageManager.Instance.GetImage ("On");
            toolStripButtonInstantUpdates.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("TurnOff");
            toolStripButtonShowHideProperties.Image = NamedImageManager.Instance.GetImage ("HideOptionsHorizontal");
            toolStripButtonShowHideProperties.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("ShowHideProperties");
            contextMenuCopyItem.Image = NamedImageManager.Instance.GetImage ("ClipboardCopy");
            contextMenuCopyItem.Text = StringLocalizer.Instance.GetLocalizedString ("Copy");
            contextMenuPasteItem.Image = NamedImageManager.Instance.GetImage ("ClipboardPaste");
            contextMenuPasteItem.Text = StringLocalizer.Instance.GetLocalizedString ("Paste");
            contextMenuDelete.Image = NamedImageManager.Instance.GetImage ("Delete");
            contextMenuDelete.Text = StringLocalizer.Instance.GetLocalizedString ("Delete");
            toolStripButtonShowHideProperties.Alignment = ToolStripItemAlignment.Right;
            SetToolButtonStates (enabledToolButtonFlags);
            }

        /// <summary>
        /// With All present, every toolbar item is enabled except Paste (and the Paste menu item)
        /// while nothing has been copied. Without All, each button follows its own flag: Copy is
        /// enabled by either Cut or Copy, and Paste needs Copy enabled and a non-empty copy buffer.
        /// Example: Add|Delete enables New and Delete, disables the rest, and leaves the toolbar
        /// visible. The rule flag is checked in both cases.
        /// </summary>
        private void SetToolButtonStates (ToolButtonFlags enabledToolButtonFlags)
            {
            if ((enabledToolButtonFlags & ToolButtonFlags.All) == ToolButtonFlags.All)
                {
                foreach (ToolStripItem item in toolStripButtons.Items)
                    {
                    if (item == toolStripButtonPaste && m_copiedObjects == null)
                        {
                        item.Enabled = false;
                        contextMenuPasteItem.Enabled = false;
                        }
                    else
                        {
                        item.Enabled = true;
                        }
                    }
                }
            else
                {
                toolStripButtonNew.Enabled = (enabledToolButtonFlags & ToolButtonFlags.Add) == ToolButtonFlags.Add;
                toolStripButtonCopy.Enabled = (enabledToolButtonFlags & ToolButtonFlags.Cut) == ToolButtonFlags.Cut
                    || (enabledToolButtonFlags & ToolButtonFlags.Copy) == ToolButtonFlags.Copy;
                toolStripButtonPaste.Enabled = toolStripButtonCopy.Enabled && (m_copiedObjects != null && m_copiedObjects.Length != 0);
                toolStripButtonDelete.Enabled = (enabledToolButtonFlags & ToolButtonFlags.Delete) == ToolButtonFlags.Delete;
                toolStripButtonInteractiveSelection.Enabled = (enabledToolButtonFlags & ToolButtonFlags.InteractiveSelection) == ToolButtonFlags.InteractiveSelection;
                // The instant-updates button is enabled by the DelayUpdates flag.
                toolStripButtonInstantUpdates.Enabled = (enabledToolButtonFlags & ToolButtonFlags.DelayUpdates) == ToolButtonFlags.DelayUpdates;
                toolStripButtonShowHideProperties.Enabled = (enabledToolButtonFlags & ToolButtonFlags.ShowHideExtendedProperties) == ToolButtonFlags.ShowHideExtendedProperties;

                // None is a bit of its own (2), so it hides the toolbar even when other flags are
                // combined with it.
                if ((enabledToolButtonFlags & ToolButtonFlags.None) == ToolButtonFlags.None)
                    {
                    toolStripButtons.Visible = false;
                    }
                }
            // The rule flag swaps which button is visible: the instant-updates button is hidden
            // and the rule button shown.
            if ((enabledToolButtonFlags & ToolButtonFlags.ActivateDeactivateRule) == ToolButtonFlags.ActivateDeactivateRule)
                {
                toolStripButtonInstantUpdates.Visible = false;
                toolStripButtonActivateDeactivateRule.Visible = true;
                }
            }

        /// <summary>
        /// Reads an icon from a manifest resource of this assembly, named by appending imageName to
        /// the Images resource prefix, and converts it to a bitmap.
        /// </summary>
        private Image GetImage (string imageName)
            {
            Icon icon = new Icon (Assembly.GetExecutingAssembly ().GetManifestResourceStream ("Bentley.RalmeNo.UI.Controls.Images." + imageName));
            return icon.ToBitmap ();
            }

        /// <summary>
        /// Rebuilds m_contentGroup from the classes the controller reports for ecObject. For plain
        /// classes, each property that passes the include and exclude lists and has no HideProperty
        /// custom attribute becomes a column. For relationship classes, the properties of the first
        /// target class become columns read through an expression path. The grid, adapter, observer
        /// and menu controller are then created, but only if the grid does not exist yet.
        /// </summary>
        private void SetupGrid (object ecObject)
            {
            Text = "Property Table Editor";

            m_contentGroup = new ContentGroup ();
            m_contentGroup.FieldDisplayInfos = new List<FieldDisplayInfo> ();

            IList<IECClass> ecClassList = new List<IECClass> ();
            ECInstanceList instances;
            // Only the class list and instance list are used here; AddItem makes its own call to
            // obtain the parent instance.
            m_ecGridController.GetPropertiesForECGrid (ecObject, ecClassList, out instances);

            // Wraps the instances in a list set because ShouldDisplayProperty takes one.
            ECInstanceListSet instnaceSet = new ECInstanceListSet ();
            instnaceSet.Add (instances);

            foreach (IECClass objectClass in ecClassList)
                {
                IECRelationshipClass relSource = objectClass as IECRelationshipClass;
                if (relSource == null)
                    {
                    foreach (IECProperty prop in objectClass)
                        {
                        // A property must pass both lists: present in the include list (or that
                        // list is null or empty), then absent from the exclude list (or that list
                        // is null or empty).
                        if (m_propertyNamesToDisplay == null || m_propertyNamesToDisplay.Count == 0 || m_propertyNamesToDisplay.Contains (prop.Name))
                            {
                            if (m_propertyNamesToHide == null || m_propertyNamesToHide.Count == 0 || !m_propertyNamesToHide.Contains (prop.Name))
                                {
                                bool showColumn = true;
                                // The hide marker is recognised by matching the custom attribute's
                                // class name, not by reference.
                                foreach (IECInstance childInstance in prop.GetCustomAttributes ())
                                    {
                                    if (childInstance.ClassDefinition.Name == ECHelper.HidePropertyClass.Name)
                                        {
                                        showColumn = false;
                                        }
                                    }

                                if (showColumn)
                                    {
                                    // Primitive properties bind directly. Generic-provider types
                                    // bind by the property name as an ECExpression and use the
                                    // provider's generic type. Array types use the property-based
                                    // constructor.
                                    if (prop.Type is IECPrimitiveType)
                                        {
                                        m_contentGroup.FieldDisplayInfos.Add (
                                        new FieldDisplayInfo (prop));
                                        }
                                    else
                                        {
                                        IGenericTypeProvider genericTypeProvider = prop.Type as IGenericTypeProvider;
                                        if (genericTypeProvider != null)
                                            {
                                            FieldDisplayInfo fieldDisplayInfo = new FieldDisplayInfo (prop.Name, prop.DisplayLabel, true, false, prop.Name,
                                                PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION, genericTypeProvider.GenericType);

                                            m_contentGroup.FieldDisplayInfos.Add (fieldDisplayInfo);
                                            }

                                        if (prop.Type is IECArrayType)
                                            {
                                            FieldDisplayInfo fieldDisplayInfo =
                                                new FieldDisplayInfo (prop, prop.Name, prop.DisplayLabel, null);

                                            m_contentGroup.FieldDisplayInfos.Add (fieldDisplayInfo);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                else
                    {
                    // Only the first target class of the relationship gives columns; other target
                    // classes add none.
                    IECClass targetClass = relSource.Target.GetClasses ()[0].Class;

                    IECInstance instanceToShow = null;
                    //find instance associated with target class
                    foreach (IECInstance instance in instances)
                        {
                        if (instance.ClassDefinition == targetClass)
                            {
                            instanceToShow = instance;
                            break;
                            }
                        }

                    foreach (IECProperty prop in targetClass)
                        {
                        if (m_propertyNamesToDisplay == null || m_propertyNamesToDisplay.Count == 0 || m_propertyNamesToDisplay.Contains (prop.Name))
                            {
                            if (m_propertyNamesToHide == null || m_propertyNamesToHide.Count == 0 || !m_propertyNamesToHide.Contains (prop.Name))
                                {
                                bool showColumn = true;
                                if (ECHelper.GetHidden (prop))
                                    showColumn = false;
                                PresentationFilterReturnValue filterReturnValue = PresentationFilterReturnValue.ReadWrite;
                                if (instanceToShow != null)
                                    filterReturnValue = m_ecGridController.ShouldDisplayProperty (instanceToShow[prop.Name], instnaceSet);

                                // A property is dropped when ECHelper marks it hidden or the
                                // controller returns Hide; ReadOnly still shows it but locks
                                // editing.
                                if (showColumn && filterReturnValue != PresentationFilterReturnValue.Hide)
                                    {
                                    IECPrimitiveType ecPrimitiveType = prop.Type as IECPrimitiveType;
                                    if (ecPrimitiveType != null)
                                        {
                                        FieldDisplayInfo fieldDisplayInfo = new FieldDisplayInfo (prop.Name,
                                            prop.DisplayLabel,
                                            true,
                                            filterReturnValue == PresentationFilterReturnValue.ReadOnly,
                                            relSource.Name + ":0:" + targetClass.Name + "." + prop.Name,
                                            PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION,
                                            ecPrimitiveType.NativeCLRType);

                                        m_contentGroup.FieldDisplayInfos.Add (fieldDisplayInfo);
                                        }
                                    else
                                        {
                                        IGenericTypeProvider genericTypeProvider = prop.Type as IGenericTypeProvider;
                                        if (genericTypeProvider != null)
                                            {
                                            FieldDisplayInfo fieldDisplayInfo = new FieldDisplayInfo (prop.Name,
                                                 prop.DisplayLabel,
                                                 true,
                                                 filterReturnValue == PresentationFilterReturnValue.ReadOnly,
                                                 relSource.Name + ":0:" + targetClass.Name + "." + prop.Name,
                                                 PresentationConstants.ACCESSORSYNTAX_ECEXPRESSION,
                                                 genericTypeProvider.GenericType);

                                            m_contentGroup.FieldDisplayInfos.Add (fieldDisplayInfo);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                }

            // If the grid already exists, the existing adapter keeps the content group it was
            // built with, and the group assigned above is not attached to it.
            if (m_ecGrid ==null)
                {
                m_ecGrid = new ECGridControl ();

                // Editing starts only through BeginEdit, which is called on cell click, on Tab
                // key-up and after a reload.
                m_ecGrid.Grid.EditMode = DataGridViewEditMode.EditProgrammatically;
                m_ecGrid.Dock = DockStyle.Fill;
                m_ecGrid.Grid.RowHeadersVisible = true;
                m_ecGrid.Grid.PreviewKeyDown += new PreviewKeyDownEventHandler (Grid_PreviewKeyDown);
                m_ecGrid.Grid.KeyUp += new KeyEventHandler (Grid_KeyUp);
                m_ecGrid.Grid.RowEnter += new DataGridViewCellEventHandler (Grid_RowEnter);
                m_ecGrid.Grid.CellClick += new DataGridViewCellEventHandler (Grid_CellClick);
                m_ecGrid.Grid.CellEndEdit += new DataGridViewCellEventHandler (Grid_CellEndEdit);
                // The adapter gets the live ParentInstances list of the current m_instanceData, so
                // AddItem calls made before the timer fires are included in the first reload.
                m_adapter = new InMemoryContentModelAdapter (m_contentGroup, m_ecGridController.GetECSession (), -1, m_instanceData.ParentInstances);

                // The custom observer is used so that column renames are forwarded to the
                // controller.
                m_observer = ECGridContentModelObserver.Observe (m_adapter, m_ecGrid);

                m_observer.ColumnLayoutChanged += m_observer_ColumnLayoutChanged;
                m_observer.OnRenameColumn += new ECGridContentModelObserver.RenameColumnDelegate (m_observer_OnRenameColumn);

                m_controller = ContentModelControllerGrid.Control (m_observer, true);

                panelGrid.Controls.Add (m_ecGrid);
                // Menu handlers are attached after the grid is placed in panelGrid.
                m_controller.CellMenuRequested += CellMenuRequested;
                m_controller.ColumnMenuRequested += ColumnMenuRequested;
                labelNoItems.Visible = false;
                }
            }

        /// <summary>
        /// The null check covers events that arrive after the parent form closed and the controller
        /// was released.
        /// </summary>
        private void m_observer_ColumnLayoutChanged (object sender, EventArgs e)
            {
            if (m_ecGridController != null)
                {
                m_ecGridController.OnColumnLayoutChanged ();
                }
            }

        /// <summary>
        /// Forwards the rename after the observer has already renamed the column (see RenameColumn
        /// below).
        /// </summary>
        private void m_observer_OnRenameColumn (string oldColumnName, string newColumnName)
            {
            if (m_ecGridController != null)
                {
                m_ecGridController.OnRenameColumn (oldColumnName, newColumnName);
                }
            }
        /// <summary>
        /// Forwards directly, without the null check the other observer forwarders use.
        /// </summary>
        private void ColumnMenuRequested (object sender, MenuEventArgs e)
            {
            m_ecGridController.OnColumnMenuRequested (sender, e);
            }

        /// <summary>
        /// Picks a formatter in order of preference. A custom-format converter formats with the
        /// current UI culture. Otherwise a plain TypeConverter is used. Otherwise the value's own
        /// string form is taken, with null when that fails.
        /// </summary>
        private static string GetStringValueFromPropertyValue (IECPropertyValue propertyValue)
            {
            string newValue;
            TypeConverter typeConverter = ECPropertyPane.GetTypeConverterInstance (propertyValue.Property);
            ECCustomFormatTypeConverter customFormatConverter = typeConverter as ECCustomFormatTypeConverter;
            if (customFormatConverter != null)
                newValue = customFormatConverter.ConvertToString (propertyValue, null, 0, System.Globalization.CultureInfo.CurrentUICulture, propertyValue.NativeValue);
            else if (typeConverter != null)
                newValue = typeConverter.ConvertToString (propertyValue.NativeValue);
            else
                if (!propertyValue.TryGetStringValue (out newValue))
                newValue = null;
            return newValue;
            }

        #endregion

        #region overrides

        // Use this method to set any defaults on the form.
        protected override void OnCreateControl ()
            {
            // The base call runs first so the control is created before settings are applied.
            base.OnCreateControl ();
            // Has no effect until SetupGrid has created the adapter; AddItem calls it again after
            // the first build.
            ApplyGridSettings ();
            if (!String.IsNullOrEmpty (m_settingsFilename))
                {
                // ParentForm must be set by this point. Settings are saved and the controller is
                // shut down on closing only when a settings file name was given.
                this.ParentForm.FormClosing += new FormClosingEventHandler (ParentForm_FormClosing);
                }
            }

        #endregion

        #region event Handlers

        /// <summary>
        /// Stops the timer first so each request gives one reload. A cancelled update is not
        /// retried until something starts the timer again. After the reload the virtual hook runs.
        /// </summary>
        private void m_reloadTimer_Tick (object sender, EventArgs e)
            {
            m_reloadTimer.Stop ();
            if (BeforeGridUpdate != null)
                {
                BeforeGridUpdateEventArgs args = new BeforeGridUpdateEventArgs ();
                BeforeGridUpdate (this, args);
                if (args.Cancel)
                    {
                    return;
                    }
                }

            ReloadGridItems (false);
            OnGridItemsReloaded ();
            }

        /// <summary>
        /// Uses the same cancel gate as the tick above but disables whichever Timer raised it. It
        /// does not call OnGridItemsReloaded.
        /// </summary>
        private void timerReload_Tick (object sender, EventArgs e)
            {
            (sender as Timer).Enabled = false;
            if (BeforeGridUpdate != null)
                {
                BeforeGridUpdateEventArgs args = new BeforeGridUpdateEventArgs ();
                BeforeGridUpdate (this, args);
                if (args.Cancel)
                    {
                    return;
                    }
                }

            ReloadGridItems (false);
            }

        /// <summary>
        /// A form implementing IMultiWizardPageGridEditor saves settings only when this control
        /// sits directly on a WizardPage the editor says to save. Any other form always saves.
        /// Afterwards the controller is unsubscribed, shut down and released.
        /// </summary>
        private void ParentForm_FormClosing (object sender, FormClosingEventArgs e)
            {
            IMultiWizardPageGridEditor editor = sender as IMultiWizardPageGridEditor;
            if (editor != null)
                {
                WizardPage page = this.Parent as WizardPage;
                if (page != null)
                    {
                    if (editor.IsActivePageToBeSaved (page.PageTitle))
                        {
                        SaveGridSettings ();
                        }
                    }
                }
            else
                {
                SaveGridSettings ();
                }
            
            if (m_ecGridController != null)
                {
                m_ecGridController.ObjectSpaceChanged -= (m_ecGridController_ObjectSpaceChanged);
                m_ecGridController.UndoRedoFinished -= (m_ecGridController_UndoRedoFinished);

                m_ecGridController.ShutDownController ();
                m_ecGridController = null;
                }
            }

       private void Grid_CellEndEdit (object sender, DataGridViewCellEventArgs e)
            {
            // The dirty list is indexed by grid row index. These flags go to the controller from
            // the instant-updates click.
            m_instanceData.ParentInstanceIsDirty[e.RowIndex] = true;
            }

        private void Grid_CellClick (object sender, DataGridViewCellEventArgs e)
            {
            // Records the column, then opens the editor at once, since the grid edits only
            // programmatically; BeginEdit(true) selects the cell's contents.
            m_columnIndex = e.ColumnIndex;
            m_ecGrid.Grid.BeginEdit (true);
            }

        private void Grid_RowEnter (object sender, DataGridViewCellEventArgs e)
            {
            // Skipped while ReloadGridItems runs, so rows entered during the reload are not passed
            // to SelectRow.
            if (!m_skipEvents)
                {
                SelectRow (e.RowIndex, false);
                }
            }

        private void m_grid_RowEnter (object sender, DataGridViewCellEventArgs e)
            {
            // In plain-grid mode, entering a row also selects it, and the index goes out through
            // the overridable OnRowSelected.
            m_grid.Rows[e.RowIndex].Selected = true;
            OnRowSelected (e.RowIndex);
            }

        private void CellMenuRequested (object sender, MenuEventArgs e)
            {
            // Removes the grid's built-in cell copy and paste entries and adds this control's
            // items. Copy and paste then work on whole instances through CopyData and PasteData,
            // and delete is added alongside them.
            e.ContextMenu.Items.RemoveByKey ("CellCopy");
            e.ContextMenu.Items.RemoveByKey ("CellPaste");
            e.ContextMenu.Items.Add (contextMenuCopyItem);
            e.ContextMenu.Items.Add (contextMenuPasteItem);
            e.ContextMenu.Items.Add (contextMenuDelete);
            }

        private void contextMenuPasteItem_Click (object sender, EventArgs e)
            {
            PasteData ();
            }

        private void contextMenuCopyItem_Click (object sender, EventArgs e)
            {
            CopyData ();
            }

        private void contextMenuDelete_Click (object sender, EventArgs e)
            {
            DeleteEntries ();
            }

        private void Grid_KeyUp (object sender, KeyEventArgs e)
            {
            // Modifiers must equal Control exactly, so Ctrl+Shift+C does not copy.
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.C)
                {
                CopyData ();
                }
            else if (e.Modifiers == Keys.Control && e.KeyCode == Keys.V)
                {
                PasteData ();

                }
            else if (e.KeyCode == Keys.Tab)
                {
                m_ecGrid.Grid.BeginEdit (true);
                }
            }

        private void Grid_PreviewKeyDown (object sender, PreviewKeyDownEventArgs e)
            {
            // Delete removes the selected entries through the same path as the toolbar button.
            if (e.KeyCode == Keys.Delete)
                {
                DeleteEntries ();
                }
            }

        private void toolStripButtonNew_Click (object sender, EventArgs e)
            {
            NewEntry ();
            }

        private void toolStripButtonDelete_Click (object sender, EventArgs e)
            {
            DeleteEntries ();
            }

        private void toolStripButtonCopy_Click (object sender, EventArgs e)
            {
            CopyData ();
            }

        private void toolStripButtonPaste_Click (object sender, EventArgs e)
            {
            PasteData ();
            }

        private void toolStripButtonInteractiveSelection_Click (object sender, EventArgs e)
            {
            // Acts only when exactly one row is selected. It passes the current cell's column name
            // and that row's instance, which is null when the instance is not a
            // LightweightInstance.
            if (m_observer != null && m_observer.SelectedIndicesCount == 1)
                {
                int index = m_observer.Grid.Grid.CurrentCell.RowIndex;
                int colIndex = m_observer.Grid.Grid.CurrentCell.ColumnIndex;
                LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
                m_ecGridController.OnInteractiveSelectionClick (m_observer.Grid.Grid.Columns[colIndex].Name, lw);
                }
            }


        private void ShowHideParentForm (bool hide)
            {
            // Does nothing while the control has no parent form.
            if (ParentForm == null) return;
            if (hide)
                {
                ParentForm.Hide ();
                }
            else
                {
                ParentForm.Show ();
                }
            }

        private void toolStripButtonShowHideProperties_Click (object sender, EventArgs e)
            {
            // The new state is the opposite of the pane's current visibility, so the button always
            // toggles.
            bool showProperties = !panelPropertyPane.Visible;
            SetShowHidePropertiesState (showProperties);
            if (ShowHideProperties != null)
                {
                // When the pane is being shown, the width sent is the one remembered at the last
                // hide; before any hide it is 0.
                ShowHideProperties (this, new ShowHidePropertiesEventArgs (showProperties, m_propPaneWidth));
                }
            }

        private void toolStripButtonActivateDeactivateRule_Click (object sender, EventArgs e)
            {
            // The controller performs the change and returns the new state, which drives both the
            // event and the button image.
            bool active = m_ecGridController.OnActiveDeactivateRuleClick ();
            if (ActivateDeactivateRule != null)
                {
                ActivateDeactivateRule (this, new ActivateDeactivateRuleEventArgs (active));
                }
            SetActivateDeactivateRuleState (active);
            }

        #endregion

        #region data editing

        private void CopyData ()
            {
            // Requires an EC grid with at least one selected row. It copies the InstanceData of
            // each selected instance into the buffer and enables Paste on the toolbar and in the
            // menu.
            if (m_ecGrid != null && m_ecGrid.Grid.SelectedRows.Count > 0)
                {
                List<object> copiedObjects = new List<object> ();
                if (m_ecGrid != null)
                    {
                    if (m_ecGrid.Grid.SelectedRows.Count == 0)
                        {
                        SelectRow (0, false);
                        }
                    }

                // Each selected index is mapped back to its LightweightInstance through the
                // observer.
                foreach (int index in m_observer.SelectedIndices)
                    {
                    LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
                    copiedObjects.Add (lw.InstanceData);
                    }

                m_copiedObjects = copiedObjects.ToArray ();

                toolStripButtonPaste.Enabled = true;
                contextMenuPasteItem.Enabled = true;
                }
            }


        private void PasteData ()
            {
            // Returns early when nothing has been copied.
            if (m_copiedObjects == null)
                return;

            // One paste per copy: after the controller takes the buffer it is cleared and Paste is
            // disabled until the next copy.
            m_ecGridController.OnPaste (m_copiedObjects);

            m_copiedObjects = null;
            toolStripButtonPaste.Enabled = false;
            contextMenuPasteItem.Enabled = false;
            }


        private void NewEntry ()
            {
            // The parent form stays hidden while the controller creates the item. AddItem re-shows
            // it, which happens only when a non-null instance comes back.
            ShowHideParentForm (true);
            IECInstance newInstance = m_ecGridController.OnNewItemSelected();
            if (newInstance != null)
                {
                AddItem (newInstance);
                }
            }


        /// <summary>
        /// Records the sort order, selected rows, selected cells and current cell, then reloads the
        /// model and restores the sort. The current cell comes back if it is still in range, and
        /// editing resumes when the grid had focus and the cell is editable. Rows, then cells, are
        /// re-selected. When nothing was selected, row 0 is selected. gridOnly is passed through to
        /// SelectRow, and the controller is told at the end.
        /// </summary>
        internal void ReloadGridItems (bool gridOnly)
            {
            if (m_observer != null)
                { 
                bool isGridInFocus = m_ecGrid != null && m_ecGrid.ContainsFocus;
                // Keeps Grid_RowEnter quiet until the model is reloaded and the sort restored.
                m_skipEvents = true;
                //get the sort order of the grid.
                IList<SortField> sortOrder = new List<SortField> ();
                // The sort order is copied into a separate list before the reload and assigned
                // back afterwards, so the user's sort survives the reload.
                foreach (SortField sortField in m_observer.SortOrder)
                    {
                    sortOrder.Add (sortField);
                    }
                IList<int> selectedRows = new List<int>();
                IList<KeyValuePair <int,int>> selectedCells = new List<KeyValuePair<int, int>> ();
                int col = -1;
                int row = -1;
                if (m_ecGrid != null )
                    {
                    foreach (DataGridViewRow gridRow in m_ecGrid.Grid.SelectedRows)
                        {
                        selectedRows.Add (gridRow.Index);
                        }
                    foreach (DataGridViewCell gridCell in m_ecGrid.Grid.SelectedCells)
                        {
                        KeyValuePair<int, int> cellInfo = new KeyValuePair<int,int> (gridCell.RowIndex, gridCell.ColumnIndex);
                        selectedCells.Add (cellInfo);
                        }
                    if (m_ecGrid.Grid.CurrentCell != null)
                        {
                        row = m_ecGrid.Grid.CurrentCell.RowIndex;
                        col = m_ecGrid.Grid.CurrentCell.ColumnIndex;
                        }
                    }
                // Any exception from ReloadModel is swallowed; sort restore, reselection and the
                // controller notification still run.
                try
                    {
                    m_observer.ReloadModel ();
                    }
                catch
                    {
                    //grid list is probably out of sync
                    }

                //reset the sort order.
                m_observer.SortOrder = sortOrder;

                m_skipEvents = false;
                // The EC grid can be null while the observer is still set, for example after
                // DeleteEntries disposed the grid and no instances remained. In that case the
                // no-items label and, if a pane exists, the no-properties label are shown.
                if (m_ecGrid == null)
                    {
                    labelNoItems.Visible = true;
                    if (m_propGrid != null)
                        {
                        m_propGrid.Visible = false;
                        lblNoProperties.Visible = true;
                        }
                    }
                else
                    {
                    if (m_ecGrid.Grid.Rows.Count > 0)
                        {
                        if (selectedRows.Count > 0 || selectedCells.Count > 0)
                            {
                            // The current cell is restored only while its column and row are still
                            // in range. Example: current cell column 2, row 5, and 4 rows after
                            // the reload: nothing is restored.
                            if (col > -1 && row > -1)
                                {
                                if (col < m_ecGrid.Grid.Columns.Count)
                                    {
                                    if (row < m_ecGrid.Grid.Rows.Count)
                                        {
                                        m_ecGrid.Grid.CurrentCell = m_ecGrid.Grid[col, row];
                                        m_ecGrid.Grid.Refresh ();
                                        if (isGridInFocus)
                                            {
                                            m_ecGrid.Grid.Focus ();
                                            if (m_ecGrid.Grid.CurrentCell != null)
                                                {
                                                if (!m_ecGrid.Grid.CurrentCell.ReadOnly)
                                                    m_ecGrid.Grid.BeginEdit (true);
                                                }
                                            }
                                        }
                                    }
                                } 
                            // Previously selected row indices are selected again by index, not by
                            // instance, so after rows shift the selection may land on different
                            // instances.
                            if (selectedRows.Count > 0)
                                {
                                foreach (int index in selectedRows)
                                    {
                                    SelectRow (index, gridOnly);
                                    }
                                }
                            else if (col == -1 && row == -1)
                                {
                                SelectRow (0, gridOnly);
                                }

                            if (selectedCells.Count > 0)
                                {
                                foreach (KeyValuePair<int, int> cellInfo in selectedCells)
                                    {
                                    int i = cellInfo.Key;
                                    int j = cellInfo.Value;

                                    // Each cell is re-selected only when its row and column are
                                    // still in range after the reload.
                                    if (i < m_ecGrid.Grid.Rows.Count)
                                        {
                                        if (j < m_ecGrid.Grid.Rows[i].Cells.Count)
                                            {
                                            m_ecGrid.Grid.Rows[i].Cells[j].Selected = true;
                                            }
                                        }
                                    }
                                }
                            }
                        else
                            {
                            // With rows present but nothing selected before, the first row becomes
                            // selected.
                            SelectRow (0, gridOnly);
                            }
                        }
                    }
                
                // The controller is notified even when the model reload failed.
                m_ecGridController.OnGridItemsReloaded();
                }

            }


        /// <summary>
        /// Does nothing without a settings file or an adapter. For each column it reads Visible,
        /// Width, Index, Label and Sorted from the column's section, and empty values keep the
        /// current setting. Sorted columns are appended to the observer's sort order. A reload is
        /// then started.
        /// </summary>
        public void ApplyGridSettings ()
            {
            if (!string.IsNullOrEmpty(m_settingsFilename))
                {
                if (m_adapter != null)
                    {
                    SortedList<int, FieldDisplayInfo> sortedDisplayInfos = new SortedList<int, FieldDisplayInfo>();
                    XmlSettings xmlSettings = new XmlSettings (m_settingsFilename);
                    foreach (FieldDisplayInfo fieldDisplayInfo in m_adapter.ContentGroup.FieldDisplayInfos)
                        {
                        string str = xmlSettings.GetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_VISIBLE);
                        if (!string.IsNullOrEmpty (str))
                            {
                            // Convert.ToBoolean accepts the "True"/"False" text that
                            // SaveGridSettings writes; other text throws FormatException.
                            fieldDisplayInfo.Visible = Convert.ToBoolean (str);
                            }

                        str = xmlSettings.GetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_WIDTH);
                        if (!string.IsNullOrEmpty (str))
                            {
                            fieldDisplayInfo.Width = Convert.ToInt32 (str);
                            }
                        
                        str = xmlSettings.GetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_INDEX);
                        if (!string.IsNullOrEmpty (str))
                            {
                            // SortedList keys must be unique, so two columns saved with the same
                            // Index throw here.
                            sortedDisplayInfos.Add (Convert.ToInt32 (str), fieldDisplayInfo);
                            }

                        str = xmlSettings.GetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_DISPLAYLABEL);
                        if (!string.IsNullOrEmpty (str))
                            {
                            fieldDisplayInfo.Label = str;
                            }

                        str = xmlSettings.GetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_SORTED);
                        if (!string.IsNullOrEmpty (str))
                            {
                            if (str == SORT_ASCENDING)
                                {
                                SortField sortField = new SortField (fieldDisplayInfo.Name, true);
                                m_observer.SortOrder.Add (sortField);
                                }
                            else if (str == SORT_DESCENDING)
                                {
                                SortField sortField = new SortField (fieldDisplayInfo.Name, false);
                                m_observer.SortOrder.Add (sortField);
                                }
                            }
                        }
                    // Reorders only when every column had a saved Index. Example: indices A=2,
                    // B=0, C=1 give the order B, C, A; if C had no index, only two of the three
                    // are keyed and the order stays as it was.
                    if (sortedDisplayInfos.Count == m_adapter.ContentGroup.FieldDisplayInfos.Count)
                        {
                        m_adapter.ContentGroup.FieldDisplayInfos.Clear ();
                        m_adapter.ContentGroup.FieldDisplayInfos.AddRange (sortedDisplayInfos.Values);
                        }

                    // The reload lets the grid pick up the changed visibility, widths, labels,
                    // order and sort.
                    m_reloadTimer.Start ();
                    }
                }
            }

        /// <summary>
        /// Writes each column's position in the current FieldDisplayInfos order (0, 1, 2, and so
        /// on), its visibility, label and width. The file is saved even when there is no adapter.
        /// </summary>
        public void SaveGridSettings ()
            {
            if (!string.IsNullOrEmpty(m_settingsFilename))
                {
                XmlSettings xmlSettings = new XmlSettings (m_settingsFilename);
                if (m_adapter != null)
                    {
                    int index = 0;
                    foreach (FieldDisplayInfo fieldDisplayInfo in m_adapter.ContentGroup.FieldDisplayInfos)
                        {
                        xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_INDEX, index.ToString());
                        xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_VISIBLE, fieldDisplayInfo.Visible.ToString ());
                        xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_DISPLAYLABEL, fieldDisplayInfo.Label);
                        xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_WIDTH, fieldDisplayInfo.Width.ToString());
                        // Only the first sort field is written: that column gets Ascending or
                        // Descending and every other column gets None. With no sort order the
                        // Sorted key is not written at all, so any older value stays in the file.
                        if (m_observer.SortOrder.Count > 0)
                            if (m_observer.SortOrder[0].Name == fieldDisplayInfo.Name)
                                {
                                if (m_observer.SortOrder[0].SortAscending)
                                    {
                                    xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_SORTED, SORT_ASCENDING);
                                    }
                                else
                                    {
                                    xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_SORTED, SORT_DESCENDING);
                                    }
                                }
                            else
                                {
                                xmlSettings.SetSectionEntryValue (fieldDisplayInfo.Name, COLUMN_SORTED, SORT_NONE);
                                }
                        index++;
                        }
                    }

                xmlSettings.SaveSettings ();
                }
            }


        /// <summary>
        /// In plain-grid mode it removes the selected rows and passes their Tags to the controller.
        /// In EC-grid mode it takes the selected instances out, saves the layout, tears down the
        /// grid and instance data, asks the controller to delete, then adds the remaining instances
        /// back through AddItem, which rebuilds the grid, and applies the saved layout.
        /// </summary>
        private void DeleteEntries ()
            {
            if (m_grid != null)
                {
                List<object> tagsToDelete = new List<object> ();
                List<int> indexesToDelete = new List<int> ();
                foreach (DataGridViewRow row in m_grid.SelectedRows)
                    {
                    tagsToDelete.Add (row.Tag);
                    int index = 0;
                    // Keeps indexesToDelete in descending order so that removing rows does not
                    // shift the rows still waiting. Example: rows visited as 2, 5, 3 build [2],
                    // then [5, 2], then [5, 3, 2], and rows 5, 3 and 2 are removed in that order.
                    foreach (int queuedIndex in indexesToDelete)
                        {
                        if (queuedIndex < row.Index)
                            {
                            break;
                            }
                        index++;
                        }
                    indexesToDelete.Insert (index, row.Index);
                    }

                foreach (int deleteIndex in indexesToDelete)
                    {
                    m_grid.Rows.RemoveAt (deleteIndex);
                    }
                // The controller receives the Tags given to AddRow, after the rows have left the
                // grid.
                m_ecGridController.DeleteItems (tagsToDelete);
                }
            else if (m_observer != null)
                {
                List<object> itemsToDelete = new List<object> ();
                foreach (int index in m_observer.SelectedIndices)
                    {
                    LightweightInstance lw = m_observer.GetHeavyweightInstanceFromRowIndex (index) as LightweightInstance;
                    itemsToDelete.Add (lw.InstanceData);
                    // Remove finds the parent by reference (IndexOf) and keeps the four
                    // InstanceData lists aligned.
                    m_instanceData.Remove (lw);
                    }
                List<object> remainingInstances = new List<object> ();
                // The survivors are recorded as their InstanceData objects before the instance
                // data is reset, so AddItem can resolve them again.
                foreach (LightweightInstance parentInstance in m_instanceData.ParentInstances)
                    {
                    remainingInstances.Add (parentInstance.InstanceData);
                    }

                // The layout is saved while the old adapter still holds the column state, so the
                // rebuilt grid can restore it through ApplyGridSettings.
                this.SaveGridSettings ();
                m_instanceData = new InstanceData(true);
                m_observer.Dispose ();
                m_adapter = null;
                if (m_ecGrid != null)
                    {
                    m_ecGrid.Dispose ();
                    m_ecGrid = null;
                    }
                m_controller = null;

                // The controller deletes after the grid is gone, so no reload can run against the
                // removed instances.
                m_ecGridController.DeleteItems (itemsToDelete);
                foreach (object instance in remainingInstances)
                    {
                    // The first AddItem sees zero parents and rebuilds the grid and columns. Each
                    // survivor goes through the IECInstance path or the controller path depending
                    // on its type.
                    AddItem (instance);
                    }
                ApplyGridSettings ();
                }
            }

        #endregion

        #region IECPresentationFilter Implementation

        PresentationFilterReturnValue IECPresentationFilter.FilterProperty (string requestor, string controlType, string propertyEnabler, string category, string stateFileName, IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
            {
            // The property pane receives this control as its filter, so every property decision
            // goes to the controller unchanged.
            return m_ecGridController.FilterProperty (requestor, controlType, propertyEnabler, category, stateFileName, propertyValue, instanceListSet);
            }


        #endregion

        #region Set Grid Column Attributes

        /// <summary>
        /// Hides Columns in the Grid
        /// </summary>
        /// <param name="columnNames"></param>
        public void HideColumns (IList<string> columnNames)
            {
            // Sets Visible on matching definitions only. The grid reflects the change on the
            // timer-driven reload, which is requested even when no content group exists.
            if (m_contentGroup != null)
                {
                foreach (FieldDisplayInfo columnInfo in m_contentGroup.FieldDisplayInfos)
                    {
                    if (columnNames.Contains (columnInfo.Name))
                        {
                        columnInfo.Visible = false;
                        }
                    }
                }

            m_reloadTimer.Enabled = true;
            }

        /// <summary>
        /// Shows the given columns in the Grid
        /// </summary>
        /// <param name="columnNames"></param>
        public void ShowColumns (IList<string> columnNames)
            {
            // Like HideColumns, but sets Visible to true. Names not matching any column are
            // ignored.
            if (m_contentGroup != null)
                {
                foreach (FieldDisplayInfo columnInfo in m_contentGroup.FieldDisplayInfos)
                    {
                    if (columnNames.Contains (columnInfo.Name))
                        {
                        columnInfo.Visible = true;
                        }
                    }
                }

            m_reloadTimer.Enabled = true;
            }

        /// <summary>
        /// Returns the visible columns in the Grid
        /// </summary>
        public IList<string> GetVisibleColumns ()
            {
            // Column names in content-group order. The list is empty before the grid has been
            // built.
            IList<string> visibbleColumns = new List<string> ();

            if (m_contentGroup != null)
                {
                foreach (FieldDisplayInfo columnInfo in m_contentGroup.FieldDisplayInfos)
                    {
                    if (columnInfo.Visible)
                        {
                        visibbleColumns.Add (columnInfo.Name);
                        }
                    }
                }

            return visibbleColumns;
            }

        /// <summary>
        /// Returns the hidden columns in the Grid
        /// </summary>
        public IList<string> GetInVisibleColumns ()
            {
            // Column names whose Visible flag is false, in content-group order. The list is empty
            // before the grid has been built.
            IList<string> visibbleColumns = new List<string> ();

            if (m_contentGroup != null)
                {
                foreach (FieldDisplayInfo columnInfo in m_contentGroup.FieldDisplayInfos)
                    {
                    if (!columnInfo.Visible)
                        {
                        visibbleColumns.Add (columnInfo.Name);
                        }
                    }
                }

            return visibbleColumns;
            }
        /// <summary>
        /// Change Header name
        /// </summary>
        public void SetColumnHeaderName (string columnName, string headerName)
            {
            // Relabels only the first column whose Name matches; the grid shows the new header
            // after the reload.
            if (m_contentGroup != null)
                {
                foreach (FieldDisplayInfo columnInfo in m_contentGroup.FieldDisplayInfos)
                    {
                    if (columnInfo.Name == columnName)
                        {
                        columnInfo.Label = headerName;
                        break;
                        }
                    }
                }

            m_reloadTimer.Enabled = true;
            }

        public void SetToolButtonState (ToolButtonFlags tbFlags, bool enabledState)
            {
            // Sets the Enabled state of the named buttons directly, without the Paste rules of
            // SetToolButtonStates. Delete and Copy also update their context-menu items.
            if ((tbFlags & ToolButtonFlags.Add) == ToolButtonFlags.Add)
                {
                toolStripButtonNew.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.Delete) == ToolButtonFlags.Delete)
                {
                toolStripButtonDelete.Enabled = enabledState;
                contextMenuDelete.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.Copy) == ToolButtonFlags.Copy)
                {
                toolStripButtonCopy.Enabled = enabledState;
                contextMenuCopyItem.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.InteractiveSelection) == ToolButtonFlags.InteractiveSelection)
                {
                toolStripButtonInteractiveSelection.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.DelayUpdates) == ToolButtonFlags.DelayUpdates)
                {
                toolStripButtonInstantUpdates.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.ShowHideExtendedProperties) == ToolButtonFlags.ShowHideExtendedProperties)
                {
                toolStripButtonShowHideProperties.Enabled = enabledState;
                }
            if ((tbFlags & ToolButtonFlags.ActivateDeactivateRule) == ToolButtonFlags.ActivateDeactivateRule)
                {
                toolStripButtonActivateDeactivateRule.Enabled = enabledState;
                }        
            }

        #endregion

        #region IDisposable Members

        protected override void Dispose (bool disposing)
        {
            // Cleanup runs only on an explicit dispose and while components is set. The observer
            // is disposed before the grid it observes.
            if( disposing)
            {
                if (components != null)
                {
                    // Tidy Up- dispose the observer 
                    if( m_observer != null)
                        m_observer.Dispose();
                    m_observer = null;
                    m_adapter = null;

                    if (m_ecGrid != null)
                    {
                        m_ecGrid.Dispose ();
                        m_ecGrid = null;
                    }
                    m_controller = null;

                    components.Dispose ();
                }
            }

            // The base dispose runs in every case.
            base.Dispose (disposing);
        }

        #endregion

        #region ECGrid Content Observer
        /// <summary>
        /// A grid observer that raises OnRenameColumn after each rename and swallows exceptions
        /// from editing the selected cells. It is built through Observe with a null file filter.
        /// </summary>
        class ECGridContentModelObserver : ContentModelObserverGrid
            {
            public delegate void RenameColumnDelegate (string oldColumName, string newColumnName);

            public event RenameColumnDelegate OnRenameColumn;
        
            public ECGridContentModelObserver (ContentModelAdapter adapter, ECGridControl grid, string[] fileFilter)
                : base (adapter, grid, fileFilter)
                {
                }
        
            public override void RenameColumn (string oldColumnName, string newColumnName)
                {
                // The base rename runs first, so subscribers see the column already renamed.
                base.RenameColumn (oldColumnName, newColumnName);
                if (OnRenameColumn != null)
                    {
                    OnRenameColumn (oldColumnName, newColumnName);
                    }
                }

            public override void OnEditSelectedCells ()
                {
                
                // A failed edit of the selected cells is swallowed and leaves the grid unchanged.
                try
                    {
                    base.OnEditSelectedCells ();
                    }
                catch 
                    {
                    }
                }

            /// <summary>
            /// Factory used by SetupGrid.
            /// </summary>
            public static ECGridContentModelObserver Observe (ContentModelAdapter adapter, ECGridControl grid)
                {
                return new ECGridContentModelObserver (adapter, grid, null);
            }
            }

        #endregion

        /// <summary>
        /// Each value is its own bit, and every test uses (flags &amp; X) == X, so flags combine
        /// with |. All and None are bits like the rest: All|Add counts as All, and any set
        /// containing None hides the toolbar in the non-All branch of SetToolButtonStates.
        /// </summary>
        [Flags]
        public enum ToolButtonFlags 
            {
            All = 1,

            None = 2,

            Add = 4,

            Cut = 8,

            Copy = 16,

            Delete = 32,

            InteractiveSelection = 64,

            DelayUpdates = 128,


            ActivateDeactivateRule = 256,

            ShowHideExtendedProperties = 512
            }


        /// <summary>
        /// Read-only state for a ShowHideProperties event: whether the pane is now shown and the
        /// pane width remembered at the last hide.
        /// </summary>
        public class ShowHidePropertiesEventArgs : EventArgs
            {
            private bool m_show;
            private int m_propertyPaneWidth;
            internal ShowHidePropertiesEventArgs (bool show, int propertyPaneWidth)
                {
                m_show = show;
                m_propertyPaneWidth = propertyPaneWidth;
                }
            public bool Show
                {
                get
                    {
                    return m_show;
                    }
                }
            public int PropetyPaneWidth
                {
                get
                    {
                    return m_propertyPaneWidth;
                    }
                }
            }

        /// <summary>
        /// Carries the rule state that the controller returned from its activate/deactivate call.
        /// </summary>
        public class ActivateDeactivateRuleEventArgs : EventArgs
            {
            private bool m_active;
            internal ActivateDeactivateRuleEventArgs (bool active)
                {
                m_active = active;
                }
            public bool Active
                {
                get
                    {
                    return m_active;
                    }
                }
            }

        /// <summary>
        /// Starts with Cancel false, so the reload goes ahead unless a handler sets it.
        /// </summary>
        public class BeforeGridUpdateEventArgs : EventArgs
            {
            private bool m_cancel;

            internal BeforeGridUpdateEventArgs ()
                {
                }

            public bool Cancel
                {
                get
                    {
                    return m_cancel;
                    }
                set
                    {
                    m_cancel = value;
                    }
                }
            }
        /// <summary>
        /// Four index-aligned lists, one entry per parent instance: the instance, its InstanceId,
        /// its related instances and its dirty flag. Add, Remove, RemoveAt and Clear change all
        /// four together. Because the struct holds list references, copies of it share the same
        /// lists.
        /// </summary>
        internal struct InstanceData
            {
            internal IList <IECInstance> ParentInstances;
            internal IList <string> ParentInstanceIDs;
            internal IList<ECInstanceList> AllInstances;
            internal IList<bool> ParentInstanceIsDirty;

            /// <summary>
            /// Creates all four lists; a default-constructed InstanceData would hold nulls, so the
            /// field is always set through this constructor.
            /// </summary>
            internal InstanceData (bool initAll)
                {
                ParentInstances = new List<IECInstance> ();
                ParentInstanceIDs = new List<string> ();
                AllInstances = new List<ECInstanceList> ();
                ParentInstanceIsDirty = new List<bool> ();
                }
            internal void Add (IECInstance parentInstance, ECInstanceList allInstances)
                {
                ParentInstances.Add (parentInstance);
                ParentInstanceIDs.Add (parentInstance.InstanceId);
                AllInstances.Add (allInstances);
                // A new parent starts clean; Grid_CellEndEdit sets its flag.
                ParentInstanceIsDirty.Add (false);
                }

            internal void Clear ()
                {
                ParentInstances.Clear ();
                ParentInstanceIDs.Clear ();
                AllInstances.Clear ();
                ParentInstanceIsDirty.Clear ();
                }

            /// <summary>
            /// Matches by InstanceId, so a different object with the same ID counts as already
            /// present.
            /// </summary>
            internal bool Contains (IECInstance parentInstance)
                    {
                if (ParentInstanceIDs.Contains (parentInstance.InstanceId))
                    {
                    return true;
                    }
                return false;
                }

            internal void RemoveAt (int index)
                {
                ParentInstances.RemoveAt (index);
                ParentInstanceIDs.RemoveAt (index);
                AllInstances.RemoveAt (index);
                ParentInstanceIsDirty.RemoveAt (index);
                }

            /// <summary>
            /// Finds the entry by IndexOf on the instance itself, unlike Contains, and does nothing
            /// when it is absent.
            /// </summary>
            internal void Remove (IECInstance parentInstance)
                {
                int index = ParentInstances.IndexOf (parentInstance);
                if (index > -1)
                    {
                    ParentInstances.RemoveAt (index);
                    ParentInstanceIDs.RemoveAt (index);
                    AllInstances.RemoveAt (index);
                    ParentInstanceIsDirty.RemoveAt (index);
                    }
                }
            }

        /// <summary>
        /// CheckOnClick flips Checked before Click is raised, so Checked here is the new state. The
        /// image and tooltip are updated. The new state, all related-instance lists and the dirty
        /// flags go to the controller.
        /// </summary>
        private void toolStripButtonInstantUpdates_Click (object sender, EventArgs e)
            {
            if (toolStripButtonInstantUpdates.Checked) //true = display continuous updates
                {
                toolStripButtonInstantUpdates.Image = NamedImageManager.Instance.GetImage ("On");
                toolStripButtonInstantUpdates.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("TurnOff");
                }
            else
                {
                toolStripButtonInstantUpdates.Image = NamedImageManager.Instance.GetImage ("Off");
                toolStripButtonInstantUpdates.ToolTipText = StringLocalizer.Instance.GetLocalizedString ("TurnOn");
                }

            m_ecGridController.OnInstantUpdatesClick (toolStripButtonInstantUpdates.Checked, m_instanceData.AllInstances, m_instanceData.ParentInstanceIsDirty);
                }
        }
    }
