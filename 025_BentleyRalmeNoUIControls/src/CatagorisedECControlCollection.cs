/*
 * Shows the properties of a set of EC instances as a stack of collapsible category panels. There
 * is one panel per distinct title among the type descriptors that an
 * ECMultiInstancePropertyAdapter returns. Each panel holds a four-column table: an optional lock
 * check box, a label, a stretch column and an editor. A set handed in is parked as pending. A 100
 * ms WinForms timer waits until 200 ms have passed since the latest request, then swaps the set
 * in: panels whose titles match are reused, new ones are created and the rest are disposed. After
 * each rebuild, editor widths are measured and the natural size is recalculated and announced. A
 * nested context menu adds text-box edit items plus entries from registered menu providers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.RalmeNo.Formatting;
using Bentley.EC.Controls;
using Bentley.ECObjects.UI.Properties;

using Bentley.UI;
using Bentley.UI.Controls;
using Bentley.UI.Controls.WinForms;

using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.UI.MultiPropertyGrid;

namespace Bentley.RalmeNo.UI.Controls
{
    public class CatagorisedECControlCollection : ECInstanceDisplayControlBase
    {
        /// <summary>
        /// Default editor size. The control starts at 110 by 20, the natural size never drops below
        /// it, and CheckSizeOfGroupPannels forces editor widths only when a measured width exceeds
        /// 110.
        /// </summary>
        private const int TYPEEDITOR_WIDTH = 110;
        private const int TYPEEDITOR_HEIGHT = 20;
        /// <summary>
        /// Custom attribute class names looked up on a changed property in
        /// PropertyValueChangedHandler. Reload is checked first, so a property carrying both
        /// attributes takes the reload branch.
        /// </summary>
        internal const string REQUIRES_RELOAD_CLASSNAME = "RequiresReload";
        internal const string REQUIRES_REFRESH_CLASSNAME = "RequiresRefresh";

        /// <summary>
        /// Fills the control with the group panel container that every CategoryPanel is added to.
        /// The editor width cap is a quarter of the primary screen's working-area width; for
        /// example, a 1920-pixel-wide working area gives a cap of 480.
        /// </summary>
        public CatagorisedECControlCollection()
        {
            m_groupPanelContainer = new GroupPanelContainer();
            m_groupPanelContainer.Dock = DockStyle.Fill;
            this.Controls.Add(m_groupPanelContainer);
            this.Size = new Size(TYPEEDITOR_WIDTH, TYPEEDITOR_HEIGHT);

            m_MAX_COLUMN_WIDTH = Screen.PrimaryScreen.WorkingArea.Width / 4;
        }

        /// <summary>
        /// Stores the presentation filter used on every rebuild and registers the menu provider
        /// only when it is non-null. The context menu created here is also assigned to every editor
        /// control, so providers are consulted wherever the menu opens.
        /// </summary>
        public CatagorisedECControlCollection(IECPresentationFilter filter, IECContextMenuProvider menuProvider)
            : this()
        {
            m_filter = filter;
            if (null != menuProvider)
                m_menuProviders.Add(menuProvider);
            this.ContextMenu = new CatagorisedECControlCollectionContextMenu(this);
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
        }

        /// <summary>
        /// Sets SkipValidation on every TypeEditorControl in each category panel's table before the
        /// base handle teardown runs. ConfigureComponent sets the same flag on editors it is about
        /// to discard.
        /// </summary>
        protected override void OnHandleDestroyed(EventArgs e)
        {
            if (null != m_groupPanelContainer)
            {
                foreach (GroupPanel group in m_groupPanelContainer.GroupPanels)
                {
                    CategoryPanel catPanel = group as CategoryPanel;
                    if (null != catPanel && null != catPanel.LayoutPanel)
                    {
                        foreach (Control control in catPanel.LayoutPanel.Controls)
                        {
                            TypeEditorControl editor = control as TypeEditorControl;
                            if (null != editor)
                            {
                                editor.SkipValidation = true;
                            }
                        }
                    }
                }
            }
            base.OnHandleDestroyed(e);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the Control and its child controls and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // Stops and frees the reload timer before the base dispose, so no further Tick reaches
            // OnReloadTimeout. DestroyHandle does the same; the null check makes whichever runs
            // second a no-op.
            if (null != m_reloadTimer)
            {
                m_reloadTimer.Stop();
                m_reloadTimer.Dispose();
                m_reloadTimer = null;
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Chooses between the two column layouts in AddControlColumns. When true, the last three
        /// columns are percent-based and editors dock to fill. When false, the editor column has a
        /// fixed width that CheckSizeOfGroupPannels widens. Column styles are picked when a panel's
        /// table is built, so a change shows in tables built afterwards.
        /// </summary>
        public bool AutoResizeColumns
        {
            internal get { return m_autoResizeColumns; }
            set { m_autoResizeColumns = value; }
        }

        /// <summary>
        /// Expands the first category panel whose title matches exactly, then re-measures widths
        /// and heights. An unknown title does nothing.
        /// </summary>
        public void ExpandPanel(string title)
        {
            CategoryPanel pannel = FindCategoryPanelByTitle(title);
            if (pannel != null)
            {
                pannel.DisplayState = GroupDisplayState.Expanded;
                CheckSizeOfGroupPannels();
            }
        }

        /// <summary>
        /// Panels in the Fixed state, which CategoryPanel gives to an untitled panel, cannot be
        /// collapsed and are left as they are.
        /// </summary>
        public void CollapsePanel(string title)
        {

            CategoryPanel pannel = FindCategoryPanelByTitle(title);
            if (pannel != null && pannel.DisplayState != GroupDisplayState.Fixed)
            {
                pannel.DisplayState = GroupDisplayState.Collapsed;
                CheckSizeOfGroupPannels();
            }
        }

        /// <summary>
        /// Returns the titles of expanded category panels in container order. Fixed panels appear
        /// in neither this list nor the one from GetCollapsedPanels.
        /// </summary>
        public List<string> GetExpandedPanels()
        {
            List<string> panels = new List<string>();
            foreach (GroupPanel pannel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = pannel as CategoryPanel;
                if (catPanel != null && catPanel.DisplayState == GroupDisplayState.Expanded)
                {
                    panels.Add(catPanel.Title);
                }
            }
            return panels;
        }
        public List<string> GetCollapsedPanels()
        {
            List<string> panels = new List<string>();
            foreach (GroupPanel pannel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = pannel as CategoryPanel;
                if (catPanel != null && catPanel.DisplayState == GroupDisplayState.Collapsed)
                {
                    panels.Add(catPanel.Title);
                }
            }
            return panels;
        }

        /// <summary>
        /// Uses the descriptor's DisplayLabel when the descriptor implements IECNamed and falls
        /// back to the empty string otherwise. An empty title yields a Fixed, uncollapsible panel.
        /// </summary>
        private string GetTitle(object obj)
        {
            IECNamed named = obj as IECNamed;
            string title = string.Empty;
            if (null != named)
            {
                title = named.DisplayLabel;
            }
            return title;
        }

        /// <summary>
        /// Returns the first panel with an equal title, or null. Because InternalSetInstanceListSet
        /// matches by title, a second descriptor with the same title reconfigures the panel built
        /// for the first one.
        /// </summary>
        private CategoryPanel FindCategoryPanelByTitle(string title)
        {
            foreach (GroupPanel groupPanel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = groupPanel as CategoryPanel;
                if (null != catPanel && title == catPanel.Title)
                {
                    return catPanel;
                }
            }
            return null;
        }

        /// <summary>
        /// Works in two passes. The first finds one editor width shared by all panels; the second
        /// applies it and refits each panel's height, and then the natural size is recomputed.
        /// Returns early once the control is disposed, because CreateGraphics cannot be used on a
        /// disposed control.
        /// </summary>
        private void CheckSizeOfGroupPannels()
        {
            if (IsDisposed)
            {
                return;
            }
            Graphics graphics = this.CreateGraphics();
            // minWidth carries across all panels and editors, so every panel ends up with the same
            // editor column width.
            int minWidth = TYPEEDITOR_WIDTH;
            foreach (GroupPanel groupPanel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = groupPanel as CategoryPanel;
                if (null != catPanel && null != catPanel.LayoutPanel)
                {
                    foreach (Control control in catPanel.LayoutPanel.Controls)
                    {
                        TypeEditorControl editor = control as TypeEditorControl;
                        if (null != editor)
                        {
                            // CalculateMinWidthOfTypeEditor receives the running width. Only when
                            // it returns that width unchanged does the code measure the editor's
                            // own Text, fold in m_maxCurrentWidth and apply the cap. Example:
                            // running width 110, text measuring 150, cap 480 gives 150, which is
                            // also stored in m_maxCurrentWidth.
                            int existingWidth = minWidth;
                            minWidth = TypeEditorControl.CalculateMinWidthOfTypeEditor(graphics, editor.Font, editor.TypeConverter, minWidth);
                            if (minWidth == existingWidth)
                            {
                                //to make sure at least it is long enought to see the lable
                                string text = control.Text;
                                SizeF size = graphics.MeasureString(text, control.Font);
                                minWidth = Math.Max(minWidth, Convert.ToInt32(size.Width));
                                minWidth = Math.Max(minWidth, m_maxCurrentWidth);

                                if (minWidth > m_MAX_COLUMN_WIDTH)
                                    minWidth = m_MAX_COLUMN_WIDTH;

                                m_maxCurrentWidth = minWidth;
                            }
                        }
                    }
                }
            }

            // Room for a drop-down button is added to every editor's width. The button is assumed
            // to be 16 pixels wide unless visual styles are active, in which case the themed
            // drop-down button's true size is used.
            Size comboButtonWidth = new Size(16, 16);//use default shortcut as a last option
            if (Application.RenderWithVisualStyles)
            {
                System.Windows.Forms.VisualStyles.VisualStyleRenderer comboButtonRenderer = new System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.ComboBox.DropDownButton.Normal);
                comboButtonWidth = comboButtonRenderer.GetPartSize(graphics, System.Windows.Forms.VisualStyles.ThemeSizeType.True);
            }

            foreach (GroupPanel groupPanel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = groupPanel as CategoryPanel;
                if (null != catPanel)
                {
                    // Widths are forced only in fixed-column mode, and only when some editor
                    // needed more than 110 pixels. Example: a measured width of 150 with a
                    // 16-pixel button and zero container padding gives 166 for both the column and
                    // each editor.
                    if (!m_autoResizeColumns && minWidth > TYPEEDITOR_WIDTH)
                    {
                        if (catPanel.LayoutPanel != null)
                        {
                            catPanel.LayoutPanel.ColumnStyles[3].Width = minWidth + comboButtonWidth.Width +
                            m_groupPanelContainer.Padding.Left + m_groupPanelContainer.Padding.Right;

                            foreach (Control control in catPanel.LayoutPanel.Controls)
                            {
                                TypeEditorControl editor = control as TypeEditorControl;
                                if (null != editor)
                                {
                                    editor.Width = minWidth + comboButtonWidth.Width;
                                }

                            }
                        }
                    }
                    // Runs for every category panel in both modes. Because ExpandPanel and
                    // CollapsePanel call this method, this is where a panel's height follows its
                    // preferred height, plus the container's top and bottom padding.
                    catPanel.Height = catPanel.PreferredSize.Height + m_groupPanelContainer.Padding.Top + m_groupPanelContainer.Padding.Bottom;
                }
            }
            RecalculateNaturalSize();
        }

        /// <summary>
        /// Subscriptions are kept in m_propertySelectedChanged.
        /// </summary>
        public override event PropertySelectedChangedHandler PropertySelectedChanged
        {
            add { m_propertySelectedChanged += value; }
            remove { m_propertySelectedChanged -= value; }
        }
        /// <summary>
        /// Raised by RecalculateNaturalSize after every sizing pass, whether or not the size
        /// actually changed.
        /// </summary>
        public override event EventHandler NaturalSizeChange;

        /// <summary>
        /// Factory that InternalSetInstanceListSet calls for each title not yet shown. A subclass
        /// can return a CategoryPanel subclass, which can then override AddControlColumns or
        /// AddControlsForPropertyValue.
        /// </summary>
        protected virtual CategoryPanel CreateCategoryPanel( ICustomTypeDescriptor type, string title)
        {
            return new CategoryPanel( type,  title, this);
        }

        /// <summary>
        /// Gives every instance with a null or empty id a new GUID string, then only schedules the
        /// rebuild. The set waits in m_pendinglistSet until the timer fires, and a newer call
        /// before then replaces it.
        /// </summary>
        protected override void SetInstanceListSet(ECInstanceListSet listSet)
        {
            foreach (ECInstanceList instanceList in listSet)
            {
                foreach (IECInstance instance in instanceList)
                {
                    if (string.IsNullOrEmpty(instance.InstanceId))
                    {
                        instance.InstanceId = Guid.NewGuid().ToString();
                    }
                }
            }
            m_pendinglistSet = listSet;

            InternalReloadProperties();
        }

        /// <summary>
        /// This allows the setting of the list set to be delayed until we are sure that they type editors have finished
        /// all of their post-click handling
        /// </summary>
        private void InternalSetInstanceListSet()
        {
            // Listeners move from the old set's first list to the new set's first list.
            // m_reloading stays true for the whole swap, so value changes raised while panels are
            // rebuilt do not queue another reload.
            if (null != m_listSet && m_listSet.Count > 0)
            {
                RemoveChangeListeners(m_listSet[0]);
            }

            m_reloading = true;

            // Consumes the pending set. When ReloadInstanceLists has re-queued m_listSet, the same
            // set is rebuilt against fresh descriptors.
            m_listSet = m_pendinglistSet;
            m_pendinglistSet = null;
            ECFilterList filters = new ECFilterList();
            if (null != m_filter)
            {
                filters.Add(m_filter);
            }
            // A new adapter is built on every swap, with a filter list that is empty when no
            // filter was given. Its type descriptors decide which panels exist; newly created
            // panels are appended after existing ones.
            m_propertyAdapter = new ECMultiInstancePropertyAdapter(m_listSet, filters, null, "CatagorisedECControlCollection", null);
            IList typeDescriptors = m_propertyAdapter.GetTypeDescriptors();
            List<string> newList = new List<string>();
            foreach (ICustomTypeDescriptor typeDescriptor in typeDescriptors)
            {
                string title = GetTitle(typeDescriptor);
                newList.Add(title);
                // Matching by title lets an existing panel keep its expanded or collapsed state
                // while ConfigureComponent gives it a fresh table.
                CategoryPanel catPanel = FindCategoryPanelByTitle(title);
                if (null == catPanel)
                {
                    catPanel = CreateCategoryPanel(typeDescriptor, title);
                    m_groupPanelContainer.Controls.Add(catPanel);
                }
                else
                {
                    catPanel.ConfigureComponent(typeDescriptor);
                }
            }

            // Stale panels are gathered first and removed afterwards, so the GroupPanels
            // collection is not changed while it is being walked. Each removed panel is disposed.
            List<CategoryPanel> removeList = new List<CategoryPanel>();
            foreach (GroupPanel groupPanel in m_groupPanelContainer.GroupPanels)
            {
                CategoryPanel catPanel = groupPanel as CategoryPanel;
                if (null != catPanel && !newList.Contains(catPanel.Title))
                {
                    removeList.Add(catPanel);
                }
            }
            foreach (CategoryPanel catPanel in removeList)
            {
                m_groupPanelContainer.Controls.Remove(catPanel);
                catPanel.Dispose();
            }

            // Sizing runs while m_reloading is still set and before listeners are attached to the
            // new first list.
            CheckSizeOfGroupPannels();

            // Only the first list is hooked; an empty list set has no list to hook.
            if (null != m_listSet && m_listSet.Count > 0)
            {
                AddChangeListeners( m_listSet[0]);
            }
            m_reloading = false;
        }

        /// <summary>
        /// Natural width is the widest panel's preferred width, which already includes padding.
        /// Natural height is the sum of panel heights, each plus vertical container padding. Both
        /// are clamped to at least 110 by 20. Example: panels 40 and 60 high with 2-pixel top and
        /// bottom padding give a height of 108.
        /// </summary>
        private void RecalculateNaturalSize()
        {
            int width = 0;
            int height = 0;
            foreach (Control control in m_groupPanelContainer.Controls)
            {
                CategoryPanel catPanel = control as CategoryPanel;
                if (null != catPanel)
                {
                    width = Math.Max(width, catPanel.PreferredSize.Width);//this includes padding
                    height += catPanel.PreferredSize.Height + m_groupPanelContainer.Padding.Top + m_groupPanelContainer.Padding.Bottom;
                }
            }
            Size naturalSize = new Size( Math.Max(width, TYPEEDITOR_WIDTH), Math.Max(height, TYPEEDITOR_HEIGHT));
            m_naturalSize = naturalSize;
            if (null != NaturalSizeChange)
            {
                NaturalSizeChange(this,new EventArgs());
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
        }

        /// <summary>
        /// On becoming visible, each panel runs CheckSize, which sets its table to the content
        /// panel width minus 4; a 300-pixel content panel gives a 296-pixel table.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
            {
                foreach (var groupPanel in m_groupPanelContainer.GroupPanels)
                {
                    CategoryPanel catPanel = groupPanel as CategoryPanel;
                    if (null != catPanel)
                    {
                        catPanel.CheckSize();
                    }
                }
            }
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
        }

        /// <summary>
        /// Subscribes the handler on each instance of one list. AddChangeListeners and
        /// RemoveChangeListeners test the same flag, so subscriptions stay paired.
        /// </summary>
        private void AddChangeListeners(ECInstanceList instanceList)
        {
            foreach (IECInstance instance in instanceList)
            {
                if (m_handleRefreshReloadChanges)
                {
                    instance.ECPropertyValueChanged += this.PropertyValueChangedHandler;
                }
            }
        }

        private void RemoveChangeListeners(ECInstanceList instanceList)
        {
            foreach (IECInstance instance in instanceList)
            {
                if (m_handleRefreshReloadChanges)
                {
                    instance.ECPropertyValueChanged -= this.PropertyValueChangedHandler;
                }
            }
        }

        /// <summary>
        /// Ignored while m_reloading is set. A property with the RequiresReload attribute goes to
        /// ReloadProperties, and otherwise one with RequiresRefresh goes to RefreshProperties. Both
        /// routes end in InternalReloadProperties, so either one only restarts the delayed rebuild.
        /// </summary>
        public void PropertyValueChangedHandler(object sender, ECPropertyValueChangedEventArgs args)
        {
            if (!m_reloading)
            {
                IECPropertyValue value = (null != args ? args.PropertyValue : null);
                if (null != value)
                {
                    IECProperty property = value.Property;
                    if (null != property)
                    {
                        IECInstance customAttributeInstance = property.GetCustomAttributes(REQUIRES_RELOAD_CLASSNAME);
                        if (null != customAttributeInstance)
                        {
                            ReloadProperties();
                        }
                        else
                        {
                            customAttributeInstance = property.GetCustomAttributes(REQUIRES_REFRESH_CLASSNAME);
                            if (null != customAttributeInstance)
                            {
                                RefreshProperties();
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Refresh is the same delayed rebuild as reload.
        /// </summary>
        public override void RefreshProperties()
        {
            InternalReloadProperties();
        }

        /// <summary>
        /// The last value computed by RecalculateNaturalSize. It is an empty Size until the first
        /// sizing pass.
        /// </summary>
        public override Size NaturalSize
        {
            get { return m_naturalSize; }
        }

        /// <summary>
        /// Removes the handler from the instances of every list in the current set. m_listSet must
        /// already be assigned, because foreach over null throws NullReferenceException.
        /// </summary>
        public override void ReleaseInstances()
        {
            foreach (ECInstanceList instanceList in m_listSet)
            {
                RemoveChangeListeners(instanceList);
            }
        }

        /// <summary>
        /// Re-measures once the window exists, so panels built before the handle was created get
        /// their widths and heights.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            CheckSizeOfGroupPannels();
        }

        /// <summary>
        /// Stops and frees the reload timer after the base teardown, so no rebuild fires for a
        /// control without a window. A later request creates a new timer.
        /// </summary>
        protected override void DestroyHandle()
        {
            base.DestroyHandle();
            if (null != m_reloadTimer)
            {
                m_reloadTimer.Stop();
                m_reloadTimer.Dispose();
                m_reloadTimer = null;
            }
        }

        /// <summary>
        /// When nothing newer is pending, the current set is re-queued so that
        /// InternalSetInstanceListSet rebuilds it. A set waiting from SetInstanceListSet takes
        /// precedence.
        /// </summary>
        private void ReloadInstanceLists()
        {
            if ( null == m_pendinglistSet)
                m_pendinglistSet = m_listSet;
            InternalSetInstanceListSet();
        }

        /// <summary>
        /// Runs on every 100 ms tick and acts only after 200 ms without a new request, so a burst
        /// of requests collapses into one rebuild. Requests at 0, 50 and 120 ms lead to a rebuild
        /// on the first tick after 320 ms. The timer stops first. m_inReload then blocks new
        /// requests until the finally clears it, and Validate runs validation on the focused
        /// control before the rebuild.
        /// </summary>
        void OnReloadTimeout(object sender, EventArgs eventArgs)
        {
            if (m_needReload)
            {
                TimeSpan timeSpan = new TimeSpan(DateTime.Now.Ticks - m_lastReloadRequest.Ticks);
                if (timeSpan.TotalMilliseconds > RELOAD_TIMEOUT_MILLISECONDS)
                {
                    m_reloadTimer.Stop();
                    m_inReload = true;
                    try
                    {
                        Validate();
                        ReloadInstanceLists();
                    }
                    finally
                    {
                        m_inReload = false;
                    }
                }
            }
        }



        /// <summary>
        /// Reload is the same delayed rebuild as refresh.
        /// </summary>
        public override void ReloadProperties()
        {
            InternalReloadProperties();
        }
        
        /// <summary>
        /// Ignored during a timer-driven rebuild, so requests raised by Validate or by the rebuild
        /// itself do not queue another. Otherwise it creates the 100 ms timer if needed, starts it
        /// if stopped and stamps the request time. Each call pushes the 200 ms deadline back.
        /// </summary>
        private void InternalReloadProperties()
        {
            if ( !m_inReload)
            {
                if ( null == m_reloadTimer)
                {
                    m_reloadTimer = new Timer();
                    m_reloadTimer.Interval = 100;
                    m_reloadTimer.Tick += OnReloadTimeout;
                }
                if (!m_reloadTimer.Enabled)
                {
                    m_reloadTimer.Start();
                }
                m_lastReloadRequest = DateTime.Now;
                m_needReload = true;
            }
        }
        
        /// <summary>
        /// One collapsible group whose TableLayoutPanel holds editors for a type descriptor.
        /// Through the private constructor it can instead hold the sub-properties of one expandable
        /// property, and then sits as a row spanning all four columns. Reconfiguring builds a whole
        /// new table, swaps it in and carries focus to the matching editor. Clicks, Enter, and
        /// typed edits followed by validation set the property's lock value to true.
        /// </summary>
        protected class CategoryPanel : GroupPanel
        {
            /// <summary>
            /// The last descriptor passed to the public ConfigureComponent.
            /// </summary>
            private ICustomTypeDescriptor m_typeDescriptor;
            /// <summary>
            /// The table currently shown. It is replaced, never edited in place, by
            /// ConfigureComponent.
            /// </summary>
            private TableLayoutPanel m_container;
            private CatagorisedECControlCollection m_parent;
            /// <summary>
            /// Set by any key other than Enter. LockControl clears it, and validation locks only
            /// while it is set.
            /// </summary>
            private bool m_changed = false;

            /// <summary>
            /// An empty title makes the panel Fixed; otherwise it starts expanded. DisplayState
            /// must be set before ConfigureComponent, because it chooses the table's vertical
            /// offset.
            /// </summary>
            public CategoryPanel(ICustomTypeDescriptor typeDescriptor, string title, CatagorisedECControlCollection parent)
            {
                m_parent = parent;
                if (title == string.Empty)
                {
                    DisplayState = GroupDisplayState.Fixed;
                }
                else
                {
                    DisplayState = GroupDisplayState.Expanded;
                }
                Title = title;
                Padding = new Padding(0, 0, 0, 0);
                Margin = new Padding(0, 0, 0, 0);
                BackColor = SystemColors.Window;

                ConfigureComponent(typeDescriptor);
            }

            /// <summary>
            /// Builds a nested panel for one expandable property, titled by its display name. It is
            /// anchored top and right, its header uses the window color, and its rows are the
            /// sub-properties the converter returns.
            /// </summary>
            private CategoryPanel( PropertyDescriptor pD, CatagorisedECControlCollection parent)
            {
                m_parent = parent;
                if (pD.DisplayName == string.Empty)
                {
                    DisplayState = GroupDisplayState.Fixed;
                }
                else
                {
                    DisplayState = GroupDisplayState.Expanded;
                }
                Title = pD.DisplayName;
                this.Anchor = AnchorStyles.Top | AnchorStyles.Right;
                Padding = new Padding(0, 0, 0, 0);
                Margin = new Padding(0, 0, 0, 0);
                BackColor = SystemColors.Window;
                Header.BackColor = SystemColors.Window;

                ConfigureComponent(pD);
            }

            /// <summary>
            /// The collection that owns this panel; layout mode and the context menu are read from
            /// it.
            /// </summary>
            public CatagorisedECControlCollection CatagorisedECControlCollection
            {
                get { return m_parent; }
            }

            /// <summary>
            /// Always creates four columns: lock box, label, stretch and editor. In fixed mode the
            /// editor column is absolute and never narrower than 114 or than the old table's editor
            /// column, so a rebuilt table keeps any width CheckSizeOfGroupPannels gave it. In auto
            /// mode the last three columns split spare width 49:1:50.
            /// </summary>
            protected virtual void AddControlColumns(TableLayoutPanel container)
            {
                float minWidth = TYPEEDITOR_WIDTH + 4;
                if (null != m_container)
                {
                    minWidth = Math.Max(minWidth, m_container.ColumnStyles[3].Width);
                }
                container.ColumnCount = 4;
                if (m_parent.AutoResizeColumns)
                {
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 49));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 1));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
                }
                else
                {
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
                    container.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, minWidth));
                }
            }

            /// <summary>
            /// Fills one row. The lock property itself gets nothing, not even a label. A property
            /// that has a lock gets a check box in column 0. Every other property gets a label in
            /// column 1 and, when its descriptor maps to an EC property value, an editor in column
            /// 3.
            /// </summary>
            protected virtual void AddControlsForPropertyValue(TableLayoutPanel container, PropertyDescriptor pD, int propertyCount)
            {
                IECPropertyValue vD = ECMultiInstancePropertyAdapter.GetPropertyValueFromPropertyDescriptor(pD);
                if (null != vD)
                {
                    if (ECHelper.IsLockProperty(vD.Property))
                    {
                        return; // Do not create an editor for the lock property
                    }
                    IECPropertyValue lockPropertyValue = ECHelper.GetLockPropertyValue(vD);
                    if (null != lockPropertyValue)
                    {
                        // The lock box is square and is disabled when either the value or its
                        // descriptor is read-only.
                        ECCheckBoxControl lockBox = new ECCheckBoxControl(lockPropertyValue);
                        lockBox.Width = lockBox.Height;
                        lockBox.Anchor = AnchorStyles.Left;
                        lockBox.Margin = new Padding(0, 0, 0, 0);
                        lockBox.Enabled = !vD.IsReadOnly && !pD.IsReadOnly;

                        container.Controls.Add(lockBox, 0, propertyCount);
                    }
                }

                // Add a label for this property value
                Label label = new Label();
                label.Top = 5;
                label.TextAlign = ContentAlignment.MiddleLeft;
                label.Anchor = AnchorStyles.Left;
                label.AutoSize = true;
                label.Text = pD.DisplayName;
                label.Margin = new Padding(0, 0, 0, 0);
                // A disabled label marks a read-only descriptor.
                label.Enabled = !pD.IsReadOnly;
                container.Controls.Add(label, 1, propertyCount);

                if (null != vD)
                {
                    IECPrimitiveType primitiveType = vD.Type as IECPrimitiveType;
                    IGenericTypeProvider genericTypeProvider = vD.Type as IGenericTypeProvider;

                    Control editorControl;
                    // Bool and BoolEntry values, whether primitive or provided by a generic type
                    // provider, get a 20 by 20 check box that locks on click. All other values get
                    // a TypeEditorControl that locks after validation once keys have been typed.
                    if ((null != primitiveType && (primitiveType.NativeCLRType == typeof(bool) || primitiveType.NativeCLRType == typeof(BoolEntry))) ||
                        (null != genericTypeProvider && (genericTypeProvider.GenericType == typeof( bool) || (genericTypeProvider.GenericType == typeof( BoolEntry)))))
                    {
                        editorControl = new CheckBoxControl(pD);

                        editorControl.Click += ecControlProperty_Click;

                        editorControl.Size = new Size(CatagorisedECControlCollection.TYPEEDITOR_HEIGHT, CatagorisedECControlCollection.TYPEEDITOR_HEIGHT);
                    }
                    else
                    {
                        object value;
                        // Falls back to the descriptor's GetValue when no native value is
                        // available.
                        if (!vD.TryGetNativeValue(out value))
                        {
                            value = pD.GetValue(vD);
                        }
                        // An editor for the same EC property in the table being replaced is passed
                        // to the new editor's constructor. m_container still points at the old
                        // table here, because the swap happens only after every row is built.
                        TypeEditorControl existingControl = GetControlForProperty(vD, m_container) as TypeEditorControl;
                        if ( null != existingControl)
                        {
                            editorControl = new TypeEditorControl(pD, value, existingControl);
                        }
                        else
                        {
                            editorControl = new TypeEditorControl(pD, value);
                        }

                        // In fixed mode the editor starts at the editor column's width; in auto
                        // mode it docks to fill instead.
                        if (!m_parent.AutoResizeColumns)
                            editorControl.Width = Convert.ToInt32(container.ColumnStyles[3].Width);

                        editorControl.Validated += ecControlProperty_Validated;
                    }

                    editorControl.Anchor = AnchorStyles.Left;
                    editorControl.Margin = new Padding(2, 2, 2, 2);
                    editorControl.Enabled = !pD.IsReadOnly;
                    // Sharing the parent's context menu makes provider entries available on every
                    // editor.
                    editorControl.ContextMenu = m_parent.ContextMenu;
                    editorControl.KeyPress += ecControlProperty_KeyPress;

                    // Check boxes are excluded from docking so they keep their square size.
                    if (m_parent.AutoResizeColumns && !(editorControl is CheckBoxControl))
                        editorControl.Dock = DockStyle.Fill;

                    container.Controls.Add(editorControl, 3, propertyCount);
                }
            }

            /// <summary>
            /// Rebuilds the panel from a type descriptor. Old editors are flagged to skip
            /// validation, and a fresh table is built row by row and added to ContentPanel. Focus
            /// then moves to the matching control, and only after that is the old table hidden,
            /// removed and disposed.
            /// </summary>
            public void ConfigureComponent(ICustomTypeDescriptor typeDescriptor)
            {
                int propertyCount = 0;
                if (null != m_container)
                {
                    // The old table's editors are flagged because the table is disposed at the end
                    // of this method.
                    foreach( object control in m_container.Controls)
                    {
                        TypeEditorControl editorControl = control as TypeEditorControl;
                        if ( null != editorControl)
                        {
                            editorControl.SkipValidation = true;
                        }
                    }
                }

                TableLayoutPanel container = new TableLayoutPanel();
                container.AutoSize = true;
                // Fixed panels offset the table 2 pixels down as well as 2 across; other panels
                // start it at the top.
                if (DisplayState == GroupDisplayState.Fixed)
                {
                    container.Location = new Point(2, 2);
                }
                else
                {
                    container.Location = new Point(2, 0);
                }
                container.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                container.GrowStyle = TableLayoutPanelGrowStyle.AddRows;
                container.Margin = new Padding(0, 0, 0, 0);
                container.Padding = new Padding(0, 0, 0, 0);

                AddControlColumns(container);

                PropertyDescriptorCollection propertyDescriptors = typeDescriptor.GetProperties();
                bool isExpandable = false;
                foreach (PropertyDescriptor pD in propertyDescriptors)
                {
                    isExpandable = false;
                    if (pD.Converter is ExpandableObjectConverter)
                    {
                        // The sub-property list is taken from the converter with a null component.
                        // A property counts as expandable only when that list is non-empty, and it
                        // then becomes a nested panel spanning all four columns.
                        PropertyDescriptorCollection pdCollection = (pD.Converter as ExpandableObjectConverter).GetProperties(pD.GetValue(null));
                        if (null != pdCollection && pdCollection.Count > 0)
                        {
                            isExpandable = true;
                        }
                    }
                    if (isExpandable)
                    {
                        CategoryPanel subPanel = new CategoryPanel(pD, m_parent);
                        // The nested panel is at least as wide as this panel's content area.
                        subPanel.Size = new Size(Math.Max(subPanel.PreferredSize.Width, ContentPanel.Width), subPanel.PreferredSize.Height);
                        container.Controls.Add(subPanel, 0, propertyCount);
                        container.SetColumnSpan(subPanel, 4);
                    }
                    else
                    {
                        AddControlsForPropertyValue(container, pD, propertyCount);
                    }
                    // propertyCount is the row index. It advances even for the lock property,
                    // whose row stays empty.
                    propertyCount++;
                }

                // The table is stretched to the content width less 4 pixels, the same margin that
                // CheckSize keeps.
                container.Size = new Size(Math.Max(container.PreferredSize.Width, ContentPanel.Width - 4)
                                                                , container.PreferredSize.Height);
                ContentPanel.Controls.Add(container);
                // FocusSimilarControl reads the active control from the old table, so it runs
                // before that table is hidden and disposed.
                if ( null != m_container)
                {
                    FocusSimilarControl(container);
                    m_container.Visible = false;
                    ContentPanel.Controls.Remove(m_container);
                    m_container.Dispose();
                }
                m_container = container;
                m_typeDescriptor = typeDescriptor;
            }


            public TableLayoutPanel LayoutPanel
            {
                get { return m_container; }
            }
            /// <summary>
            /// Sets the lock value of the control's property to true when the property has one, and
            /// clears m_changed in every case.
            /// </summary>
            private void LockControl(Control control)
            {
                if (null != control)
                {
                    IECPropertyValue propertyValue = GetPropertyValueForControl(control);
                    if (null != propertyValue)
                    {
                        IECPropertyValue lockPropertyValue = ECHelper.GetLockPropertyValue(propertyValue);
                        if (null != lockPropertyValue)
                        {
                            lockPropertyValue.NativeValue = true;
                        }
                    }
                }
                m_changed = false;
            }

            /// <summary>
            /// Maps a control back to its EC property value. A TypeEditorControl, or a child of
            /// one, maps through its wrapped descriptor. A CheckBoxControl maps through its
            /// descriptor, and a type descriptor context maps through its property value. Anything
            /// else gives null.
            /// </summary>
            private IECPropertyValue GetPropertyValueForControl(Control control)
            {
                TypeEditorControl typeEditorControl = control as TypeEditorControl;
                if (null == typeEditorControl)
                {
                    typeEditorControl = control.Parent as TypeEditorControl;
                }
                if (null != typeEditorControl)
                {
                    return ECMultiInstancePropertyAdapter.GetPropertyValueFromPropertyDescriptor(typeEditorControl.WrappedPropertyDescriptor);
                }
                CheckBoxControl boolEditorControl = control as CheckBoxControl;
                if (null != boolEditorControl)
                {
                    return ECMultiInstancePropertyAdapter.GetPropertyValueFromPropertyDescriptor(boolEditorControl.PropertyDescriptor);
                }
                IPropertyProviderTypeDescriptorContext providerContext = control as IPropertyProviderTypeDescriptorContext;
                if (null != providerContext)
                {
                    return providerContext.PropertValue;
                }
                return null;
            }
            /// <summary>
            /// Reads the panel's active control before the table is swapped.
            /// </summary>
            private void FocusSimilarControl(TableLayoutPanel container)
            {
                Control currentActive = ActiveControl;
                bool focused = ContainsFocus;
                FocusSimilarControl(container, currentActive);
            }

            /// <summary>
            /// Finds the control for the same EC property in the new table. If that control has
            /// children, SelectNextControl moves focus forward from it through nested tab stops.
            /// When the old focus was inside a TypeEditorControl, the selection start, length and
            /// caret position are copied over. A control without children becomes active directly.
            /// </summary>
            private void FocusSimilarControl(TableLayoutPanel container, Control currentActive)
            {
                if (null != currentActive)
                {
                    IECPropertyValue propertyValue = GetPropertyValueForControl(currentActive);
                    if (null != propertyValue)
                    {
                        Control newActive = GetControlForProperty(propertyValue, container);
                        if (null != newActive)
                        {
                            if (newActive.Controls.Count > 0)
                            {
                                int start = 0;
                                int length = 0;
                                Point pos = Point.Empty;
                                TypeEditorControl editorControl = currentActive.Parent as TypeEditorControl;
                                if (null != editorControl)
                                {
                                    start = editorControl.SelectionStart;
                                    length = editorControl.SelectionLength;
                                    pos = editorControl.CaretPos;
                                }
                                SelectNextControl(newActive, true, true, true, true);
                                TypeEditorControl subEditorControl = newActive as TypeEditorControl;
                                if (null != subEditorControl)
                                {
                                    subEditorControl.SelectionStart = start;
                                    subEditorControl.SelectionLength = length;
                                    subEditorControl.CaretPos = pos;
                                }
                            }
                            else
                            {
                                ActiveControl = newActive;
                            }
                        }
                    }
                }
             }

            /// <summary>
            /// Returns the first control in the table whose EC property is the same object as the
            /// given value's property. Null arguments or no match give null.
            /// </summary>
            private Control GetControlForProperty(IECPropertyValue propValue, TableLayoutPanel container)
            {
                if (null != propValue && null != container)
                {
                    foreach (Control control in container.Controls)
                    {
                        IECPropertyValue controlPropValue = GetPropertyValueForControl(control);
                        if (null != controlPropValue && propValue.Property == controlPropValue.Property)
                        {
                            return control;
                        }
                    }
                }
                return null;
            }

            /// <summary>
            /// Keeps the table 4 pixels narrower than ContentPanel. Called on size changes and when
            /// the parent becomes visible.
            /// </summary>
            internal void CheckSize()
            {
                if (null != m_container && null != ContentPanel)
                {
                    m_container.Width = ContentPanel.Width - 4;
                }
            }
            /// <summary>
            /// The same rebuild as the public overload, for a nested panel. Rows come from the
            /// expandable converter's sub-properties without further nesting, and m_typeDescriptor
            /// is not set. It is only reached for properties already found expandable, so the
            /// converter cast succeeds.
            /// </summary>
            private void ConfigureComponent(PropertyDescriptor pD)
            {
                int propertyCount = 0;
                if (null != m_container)
                {
                    foreach (object control in m_container.Controls)
                    {
                        TypeEditorControl editorControl = control as TypeEditorControl;
                        if (null != editorControl)
                        {
                            editorControl.SkipValidation = true;
                        }
                    }
                }
                TableLayoutPanel container = new TableLayoutPanel();
                container.AutoSize = true;
                if (DisplayState == GroupDisplayState.Fixed)
                {
                    container.Location = new Point(2, 2);
                }
                else
                {
                    container.Location = new Point(2, 0);
                }
                container.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                container.GrowStyle = TableLayoutPanelGrowStyle.AddRows;
                container.Margin = new Padding(0, 0, 0, 0);
                container.Padding = new Padding(0, 0, 0, 0);

                AddControlColumns(container);

                object enumValue = pD.GetValue(null);
                PropertyDescriptorCollection propDescriptors = (pD.Converter as ExpandableObjectConverter).GetProperties(enumValue);
                if (null != propDescriptors && propDescriptors.Count > 0)
                {
                    foreach (PropertyDescriptor pd in propDescriptors)
                    {
                        AddControlsForPropertyValue(container, pd, propertyCount);
                        propertyCount++;
                    }
                }

                container.Size = new Size(Math.Max(container.PreferredSize.Width, ContentPanel.Width - 4)
                                                                , container.PreferredSize.Height);
                ContentPanel.Controls.Add(container);
                if (null != m_container)
                {
                    FocusSimilarControl(container);
                    m_container.Visible = false;
                    ContentPanel.Controls.Remove(m_container);
                    m_container.Dispose();
                }
                m_container = container;
            }

            protected override void OnSizeChanged(EventArgs e)
            {
                base.OnSizeChanged(e);
                CheckSize();
            }

            /// <summary>
            /// Locks the sender's property only when keys have been typed since the last lock.
            /// </summary>
            private void TypeEditorCollection_AfterChange( object sender, ValueChangeEventArgs e)
            {
                if ( m_changed)
                {
                    LockControl(sender as Control);
                }
            }

            /// <summary>
            /// A click locks at once without checking m_changed. This handler is attached to the
            /// bool check boxes.
            /// </summary>
            protected void ecControlProperty_Click(object sender, EventArgs e)
            {
                LockControl(sender as Control);
            }

            /// <summary>
            /// Enter locks immediately. Any other key only records an edit, which is locked when
            /// the editor is validated.
            /// </summary>
            protected void ecControlProperty_KeyPress(object sender, KeyPressEventArgs e)
            {
                if ('\r' == e.KeyChar)
                {
                    LockControl(sender as Control);
                }
                else
                {
                    m_changed = true;
                }
            }

            /// <summary>
            /// Validation locks only after typed edits, so focus leaving an untouched editor leaves
            /// its lock alone.
            /// </summary>
            private void ecControlProperty_Validated(object sender, EventArgs e)
            {
                if (m_changed)
                {
                    LockControl(sender as Control);
                }
            }
        }

        /// <summary>
        /// Context menu shared by the control and all its editors. On every popup it rebuilds its
        /// items: standard edit items when the source is a TextBox, then entries from each
        /// registered provider.
        /// </summary>
        private class CatagorisedECControlCollectionContextMenu : ContextMenu
        {
            private CatagorisedECControlCollection m_parent;
            public CatagorisedECControlCollectionContextMenu(CatagorisedECControlCollection parent)
            {
                m_parent = parent;
            }
            /// <summary>
            /// Each provider receives the property value from the source text box's parent when
            /// that parent is a type descriptor context, and null otherwise. Returned entries are
            /// appended in provider order.
            /// </summary>
            public virtual void CollectMenuEntries(ContextMenuEntryArray menuItems, string controlType, bool isEditingValue, object control)
            {
                if (m_parent.m_menuProviders != null)
                {
                    foreach (IECContextMenuProvider provider in m_parent.m_menuProviders)
                    {
                        TextBox sourceControl = SourceControl as TextBox;
                        IECPropertyValue propertyValue = null;
                        if (null != sourceControl)
                        {
                            IPropertyProviderTypeDescriptorContext providerContext = sourceControl.Parent as IPropertyProviderTypeDescriptorContext;
                            if (null != providerContext)
                                propertyValue = providerContext.PropertValue;
                        }
                        IECContextMenuEntry[] menuEntries = provider.GetMenuItems("", controlType, isEditingValue, null, null, propertyValue, null, control, menuItems);
                        if (menuEntries != null)
                            menuItems.InsertRange(menuItems.Count, menuEntries);
                    }
                }
            }

            protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
            {
                bool result = base.ProcessCmdKey(ref msg, keyData);
                return result;
            }

            /// <summary>
            /// Handles Ctrl+Z, X, C, V and A for a TextBox directly and reports them as handled.
            /// Ctrl+W, Ctrl+Y, all other keys, and any control that is not a TextBox fall through
            /// to the base class.
            /// </summary>
            protected override bool ProcessCmdKey(ref Message msg, Keys keyData, Control control)
            {
                StandardMenuAction action = StandardMenuAction.None;
                TextBox textBox = control as TextBox;
                if (null != textBox)
                {
                    switch (keyData)
                    {
                        case Keys.Control | Keys.Z:
                            action = StandardMenuAction.Undo;
                            break;
                        case Keys.Control | Keys.X:
                            action = StandardMenuAction.Cut;
                            break;
                        case Keys.Control | Keys.C:
                            action = StandardMenuAction.Copy;
                            break;
                        case Keys.Control | Keys.V:
                            action = StandardMenuAction.Paste;
                            break;
                        case Keys.Control | Keys.A:
                            action = StandardMenuAction.SelectAll;
                            break;
                        case Keys.Control | Keys.W:
                            //currently no corresponding action
                            break;
                        case Keys.Control | Keys.Y:
                            //currently no corresponding action
                            break;
                    }
                    if (StandardMenuAction.None != action)
                    {
                        StandardMenuItem.DoAction(textBox, action);
                        return true;
                    }
                }
                return base.ProcessCmdKey(ref msg, keyData, control);
            }

            /// <summary>
            /// Items are cleared each time, so enabled states follow the current selection and
            /// read-only state. isEditingValue is true only when the menu opened on a text box.
            /// </summary>
            protected override void OnPopup(EventArgs e)
            {
                MenuItems.Clear();

                TextBox currentTextBox = SourceControl as TextBox;
                if (null != currentTextBox)
                {
                    AddStandardMenuItems(currentTextBox);
                }

                ContextMenuEntryArray menuItems = new ContextMenuEntryArray();

                CollectMenuEntries(menuItems, "TypeEditorCollection", (null != currentTextBox), SourceControl);

                ContextMenuUtils.CreateCollectedMenuEntries(menuItems, MenuItems);

                base.OnPopup(e);
            }

            /// <summary>
            /// Cut and Copy need selected text. Undo, Cut, Paste and Delete need an editable box,
            /// and Undo also needs CanUndo. Select All is always enabled.
            /// </summary>
            private void AddStandardMenuItems(TextBox sourceControl)
            {
                bool canCopy = sourceControl.SelectedText.Length != 0;
                bool canEdit = !sourceControl.ReadOnly;

                MenuItems.Add(new StandardMenuItem("Undo", StandardMenuAction.Undo, sourceControl, sourceControl.CanUndo && canEdit));
                MenuItems.Add(new MenuItem("-"));
                MenuItems.Add(new StandardMenuItem("Cut", StandardMenuAction.Cut, sourceControl, canCopy && canEdit));
                MenuItems.Add(new StandardMenuItem("Copy", StandardMenuAction.Copy, sourceControl, canCopy));
                MenuItems.Add(new StandardMenuItem("Paste", StandardMenuAction.Paste, sourceControl, canEdit));
                MenuItems.Add(new StandardMenuItem("Delete", StandardMenuAction.Delete, sourceControl, canEdit));
                MenuItems.Add(new MenuItem("-"));
                MenuItems.Add(new StandardMenuItem("SelectAll", StandardMenuAction.SelectAll, sourceControl, true));
            }
        }

        /// <summary>
        /// None means no action; each other member maps to one TextBox operation in DoAction.
        /// </summary>
        internal enum StandardMenuAction
        {
            None,
            Undo,
            Cut,
            Copy,
            Paste,
            Delete,
            SelectAll
        }
        /// <summary>
        /// Menu item bound to one text box and one action. A shortcut is assigned per action but
        /// hidden from display.
        /// </summary>
        private class StandardMenuItem : MenuItem
        {
            private StandardMenuAction m_action;
            private TextBox m_sourceControl;
            internal StandardMenuItem(string key, StandardMenuAction menuAction, TextBox sourceControl, bool enabled)
                : base(key)
            {
                m_action = menuAction;
                m_sourceControl = sourceControl;
                Enabled = enabled;

                switch (m_action)
                {
                    case StandardMenuAction.Undo:
                        Shortcut = Shortcut.CtrlZ;
                        break;
                    case StandardMenuAction.Cut:
                        Shortcut = Shortcut.CtrlX;
                        break;
                    case StandardMenuAction.Copy:
                        Shortcut = Shortcut.CtrlC;
                        break;
                    case StandardMenuAction.Paste:
                        Shortcut = Shortcut.CtrlV;
                        break;
                    case StandardMenuAction.Delete:
                        Shortcut = Shortcut.Del;
                        break;
                    case StandardMenuAction.SelectAll:
                        Shortcut = Shortcut.CtrlA;
                        break;
                }
                ShowShortcut = false;
            }

            protected override void Dispose(bool disposing)
            {
                if (disposing && null != m_sourceControl)
                    m_sourceControl.Dispose();
                base.Dispose(disposing);
            }

            /// <summary>
            /// Runs the bound action on the text box the menu was opened for.
            /// </summary>
            protected override void OnClick(EventArgs eventArgs)
            {
                DoAction(m_sourceControl, m_action);
            }

            /// <summary>
            /// Delete replaces the selection with an empty string, and the other actions call the
            /// matching TextBox method. None does nothing.
            /// </summary>
            internal static void DoAction(TextBox control, StandardMenuAction action)
            {
                switch (action)
                {
                    case StandardMenuAction.Undo:
                        control.Undo();
                        break;
                    case StandardMenuAction.Cut:
                        control.Cut();
                        break;
                    case StandardMenuAction.Copy:
                        control.Copy();
                        break;
                    case StandardMenuAction.Paste:
                        control.Paste();
                        break;
                    case StandardMenuAction.Delete:
                        control.SelectedText = string.Empty;
                        break;
                    case StandardMenuAction.SelectAll:
                        control.SelectAll();
                        break;
                }
            }
        }
        /// <summary>
        /// Quiet period after the latest request before OnReloadTimeout rebuilds. With the 100 ms
        /// tick, a rebuild lands between about 200 and 300 ms after the last request.
        /// </summary>
        private const int RELOAD_TIMEOUT_MILLISECONDS = 200;

        private PropertySelectedChangedHandler m_propertySelectedChanged;
        /// <summary>
        /// Built for the current set on every swap; supplies the type descriptors behind the
        /// panels.
        /// </summary>
        private ECMultiInstancePropertyAdapter m_propertyAdapter;
        /// <summary>
        /// The instance set currently shown. Only its first list is subscribed for value changes.
        /// </summary>
        private ECInstanceListSet m_listSet;
        /// <summary>
        /// The set waiting for the timer; null once InternalSetInstanceListSet consumes it.
        /// </summary>
        private ECInstanceListSet m_pendinglistSet;
        /// <summary>
        /// Optional presentation filter; null gives an empty filter list.
        /// </summary>
        private IECPresentationFilter m_filter;
        private GroupPanelContainer m_groupPanelContainer;
        /// <summary>
        /// True during InternalSetInstanceListSet, so PropertyValueChangedHandler ignores the
        /// changes the rebuild causes.
        /// </summary>
        private bool m_reloading = false;
        private Timer m_reloadTimer;
        private DateTime m_lastReloadRequest;       // Updated each time the caller requests a reload. Reload must follow this request
        //  by 200 ms or else the request is ignored.
        private bool m_needReload;                  // True if the caller has requested a reload but we have failed to reload because 
        //  the interval since the last request is less than RELOAD_TIMEOUT_MILLISECONDS
        private bool m_inReload;                    // some events that occur during reload call other code that can re-enter ReloadInstanceLists
        //  this flag is set while ReloadInstanceLists code is running so that we do not reenter.
        private ECMenuProviderList m_menuProviders = new ECMenuProviderList();
        /// <summary>
        /// Widest panel width by total panel height, at least 110 by 20 after the first sizing
        /// pass.
        /// </summary>
        private Size m_naturalSize;
        private bool m_autoResizeColumns = false; 
        /// <summary>
        /// Cap on the measured editor width, a quarter of the working-area width.
        /// </summary>
        private int m_MAX_COLUMN_WIDTH;
        /// <summary>
        /// Largest capped width from earlier sizing passes. Since it is folded into each new value
        /// before capping, it never decreases.
        /// </summary>
        private int m_maxCurrentWidth;
        private bool m_handleRefreshReloadChanges = true;     // Set to true to handle refresh/reload events in the customattributevalues
    }
}
