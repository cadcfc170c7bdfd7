/*
 * Shows a set of EC instance lists for editing by hosting an ECPropertyPane subclass inside a
 * fill-docked panel, behind the ECInstanceDisplayControlBase interface. Constructors collect
 * presentation filters and context menu providers, then InitializeComponent builds the panel and
 * InitializePropertyPane creates the pane inside it, in that order. SetInstanceListSet gives
 * instances without an id a new GUID, hands the set to the pane, and subscribes to value changes
 * on one watched instance. Selection and value-change handlers move that single subscription to
 * whichever instance was last touched. The nested pane reports changes in its natural height after
 * each reload.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    /// A List control that provides the functionality to edit a collection of IECInstances.<br />
    /// This class mimics the layout and methodology of the EC ECPropertyPane Class.
    /// </summary>

    [ToolboxItem(false)]
    public class PropertyGrid : ECInstanceDisplayControlBase
        {
        /// <summary>
        /// Handlers are kept in a local delegate rather than forwarded to the pane, so they run
        /// only after m_propertyPane_PropertySelectedChanged has updated the watched instance; the
        /// pane's own sender is passed on.
        /// </summary>
        public override event PropertySelectedChangedHandler PropertySelectedChanged
            {
            add
                {
                m_propertySelectedChanged += value;
                }
            remove
                {
                m_propertySelectedChanged -= value;
                }
            }
        /// <summary>
        /// Subscriptions go straight to the pane, so handlers receive the pane's Parent, the grid
        /// panel, as sender, and the pane must already exist.
        /// </summary>
        public override event EventHandler NaturalSizeChange
            {
            add { m_propertyPane.NaturalSizeChange += value; }
            remove { m_propertyPane.NaturalSizeChange -= value; }
            }


        private ResizingPropertyPane        m_propertyPane;
        private PropertySelectedChangedHandler  m_propertySelectedChanged;
        /// <summary>
        /// The one instance whose ECPropertyValueChanged is subscribed; SetInstanceListSet and
        /// SetWatchedInstance detach the old one before attaching a new one, so at most one
        /// subscription is held.
        /// </summary>
        private IECInstance                 m_ecInstance;
        private Panel                       m_gridPanel;
        private IContainer                  components;

        /// <summary>
        /// Filters gathered by the constructors and AddPresentationFilter; passed to the pane only
        /// when non-empty.
        /// </summary>
        private ECFilterList                m_filters           = new ECFilterList();   // Filter list of filter clases
        private ECMenuProviderList          m_menuProviders     = new ECMenuProviderList();

        public PropertyGrid ()
            :base ()
            {
            InitializeComponent ();
            InitializePropertyPane();
            }
        public PropertyGrid(IECPresentationFilter filter)
            : base()
            {
            m_filters.Add(filter);
            InitializeComponent();
            InitializePropertyPane();
            }

        /// <summary>
        /// Create a new PropertyGridControl based on a single filter and a single menu provider
        /// </summary>
        public PropertyGrid(IECPresentationFilter filter, IECContextMenuProvider menuProvider)
            : base()
            {
            if (menuProvider != null)
                m_menuProviders.Add(menuProvider);

            m_filters.Add(filter);

            InitializeComponent();
            InitializePropertyPane();
            }

        /// <summary>
        /// The caller's list replaces the default one by reference, so later AddPresentationFilter
        /// calls add to the caller's list.
        /// </summary>
        public PropertyGrid (ECFilterList filters, IECContextMenuProvider menuProvider)
            : base ()
            {
            if (menuProvider != null)
                m_menuProviders.Add(menuProvider);

            m_filters = filters;

            InitializeComponent ();
            InitializePropertyPane();
            }

        protected override void Dispose( bool disposing )
            {
            if (disposing)
                {
                if (components != null)
                    components.Dispose();
                }

            base.Dispose( disposing );
            }

        /// <summary>
        /// Add a new ECPresentationFilter to the list of filters
        /// </summary>
        /// <param name="filter"></param>
        public void AddPresentationFilter(IECPresentationFilter filter)
            {
            // The pane was already built in the constructor; if the list was empty then, the pane
            // received null instead of this list.
            m_filters.Add(filter);
            }

        /// <summary>
        /// Required method for Designer support - do not modify<br />
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
            {
            this.components = new System.ComponentModel.Container();
            this.m_gridPanel = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // m_gridPanel
            // 
            this.m_gridPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_gridPanel.Location = new System.Drawing.Point(0, 0);
            this.m_gridPanel.Name = "m_gridPanel";
            this.m_gridPanel.Size = new System.Drawing.Size(250, 150);
            this.m_gridPanel.TabIndex = 2;
            // 
            // PropertyGridControl
            // 
            this.Controls.Add(this.m_gridPanel);
            this.Name = "PropertyGridControl";
            this.Size = new System.Drawing.Size(250, 150);
            this.ResumeLayout(false);

            }

        /// <summary>
        /// Order matters: detach from the old watched instance, give ids, load the pane, then pick
        /// the new watched instance.
        /// </summary>
        protected override void SetInstanceListSet(ECInstanceListSet listSet)
            {
            if (m_ecInstance != null)
                {
                m_ecInstance.ECPropertyValueChanged -= new ECPropertyValueChangedHandler(m_ecInstance_ECPropertyValueChanged);
                }

            if (null != listSet)
                {
                foreach (ECInstanceList featureList in listSet)
                    {

                    foreach (IECInstance instance in featureList)
                        {
                        // An instance with a null or empty id gets a new GUID string before the
                        // pane sees it; instances that already have an id keep it.
                        if (string.IsNullOrEmpty(instance.InstanceId))
                            instance.InstanceId = System.Guid.NewGuid().ToString();
                        }
                    }
                }

            m_propertyPane.SetInstanceListSet(listSet);
            m_propertyPane.ReloadProperties();

            // Only the first instance of the first list is watched; a null set, an empty set or an
            // empty first list leaves nothing watched.
            if ((null != listSet) && (0 < listSet.Count))
                {
                ECInstanceList eCInstanceList = listSet[0];
                if (0 < eCInstanceList.Count)
                    {
                    m_ecInstance = eCInstanceList[0];

                    m_ecInstance.ECPropertyValueChanged += new ECPropertyValueChangedHandler(m_ecInstance_ECPropertyValueChanged);
                    }
                else
                    m_ecInstance = null;
                }
            else
                m_ecInstance = null;
            }

        public override void RefreshProperties()
            {
            if (m_propertyPane != null)
                m_propertyPane.RefreshProperties();
            }

        /// <summary>
        /// Detaches the handler but leaves m_ecInstance set, so a later SetInstanceListSet detaches
        /// from it again.
        /// </summary>
        public override void ReleaseInstances()
            {
            if (m_ecInstance != null)
                m_ecInstance.ECPropertyValueChanged -= new ECPropertyValueChangedHandler(m_ecInstance_ECPropertyValueChanged);
            }
        /// <summary>
        /// An ECPropertyPane that raises NaturalSizeChange, with its parent as sender, whenever
        /// NaturalHeight differs after a reload from the height last seen.
        /// </summary>
        class ResizingPropertyPane : ECPropertyPane
            {
            /// <summary>
            /// Last natural height seen after a reload; starts at 0.
            /// </summary>
            int                 m_naturalHeight;

            public event EventHandler NaturalSizeChange;
            internal ResizingPropertyPane(ECFilterList filters, ECMenuProviderList menuProviders)
                : base((ECInstanceListSet)null, filters, menuProviders, null, false, true, true, "myStateFileName", 0)
                { }

            protected override void ReloadInstanceLists()
                {
                base.ReloadInstanceLists();
                // Example: after the first reload NaturalHeight is 120, which differs from 0, so
                // the event fires and 120 is stored; a later reload that still gives 120 fires
                // nothing.
                if (m_naturalHeight != NaturalHeight)
                    {
                    if (NaturalSizeChange != null)
                        NaturalSizeChange(this.Parent, new EventArgs());
                    m_naturalHeight = NaturalHeight;
                    }
                }

            }

        /// <summary>
        /// Width follows the control; height is what the pane needs for its rows.
        /// </summary>
        public override Size NaturalSize
            {
            get
                {
                return new Size(Width, m_propertyPane.NaturalHeight);
                }
            }

        /// <summary>
        /// Skipped in design mode, leaving m_propertyPane null. An empty filter list is passed to
        /// the pane as null.
        /// </summary>
        private void InitializePropertyPane()
            {
            if (!DesignMode)
                {
                ECFilterList filters = null;
                if (0 < m_filters.Count)
                    filters = m_filters;

                m_propertyPane = new ResizingPropertyPane(filters, m_menuProviders);
                // The pane is parented to the grid panel, docked left and sized to the panel's
                // current size; OnResize keeps that size in step.
                m_propertyPane.Parent           = m_gridPanel;
                m_propertyPane.Location         = new Point(0, 0);
                m_propertyPane.Anchor           = AnchorStyles.Top;
                m_propertyPane.Dock             = DockStyle.Left;
                m_propertyPane.PropertySelectedChanged += new PropertySelectedChangedHandler(m_propertyPane_PropertySelectedChanged);
                m_propertyPane.MergeState       = true;
                m_propertyPane.Width            = m_gridPanel.Width;
                m_propertyPane.Height           = m_gridPanel.Height;
                m_propertyPane.Show ();
                }
            }

        private void m_propertyPane_PropertySelectedChanged(object sender, PropertySelectedChangedEventArgs args)
            {
            SetWatchedInstance(args.PropertyValue.Instance);

            if (m_propertySelectedChanged != null)
                {
                m_propertySelectedChanged (sender, args);
                }
            }

        private void m_ecInstance_ECPropertyValueChanged (object sender, ECPropertyValueChangedEventArgs args)
            {
            SetWatchedInstance(args.PropertyValue.Instance);
            }

        /// <summary>
        /// Returns early for the instance already watched, so the same handler is never attached
        /// twice. Example: selecting a property on instance B while A is watched detaches A and
        /// attaches B.
        /// </summary>
        private void SetWatchedInstance(IECInstance instance)
            {
            if (instance == m_ecInstance)
                return;
            if (m_ecInstance != null)
                m_ecInstance.ECPropertyValueChanged -= new ECPropertyValueChangedHandler(m_ecInstance_ECPropertyValueChanged);
            m_ecInstance = instance;
            if (m_ecInstance != null)
                m_ecInstance.ECPropertyValueChanged += new ECPropertyValueChangedHandler(m_ecInstance_ECPropertyValueChanged);
            }

        /// <summary>
        /// The pane is docked left, not filled, so its size is copied from the fill-docked panel
        /// after the base resize.
        /// </summary>
        protected override void OnResize(EventArgs e)
            {
            this.Width = this.ClientSize.Width;
            base.OnResize(e);
            if (m_propertyPane != null)
                {
                m_propertyPane.Width = m_gridPanel.Width;
                m_propertyPane.Height = m_gridPanel.Height;
                m_propertyPane.ResumeLayout();
                }
            }

        public override void ReloadProperties()
            {
            m_propertyPane.ReloadProperties();
            }
        }
    }
