// Bentley.RalmeNo.Objects.Presentation	
namespace Bentley.RalmeNo.Objects.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Text;
    using System.Windows.Forms;

    using Bentley.UI.Controls.WinForms;

    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.UI;

    using Bentley.RalmeNo.UI.Controls;

    using Bentley.RalmeNo.CadSystem;
    using Bentley.RalmeNo.Graphics;

    using Bentley.RalmeNo.Objects.Integrity;
    using Bentley.RalmeNo.Objects.Presentation.GenericTree;

    using Bentley.DgnPlatformNET.Elements;

    using ECInstance = Bentley.ECObjects.Instance.IECInstance;
    using OSElement = Bentley.DgnPlatformNET.Elements.Element;
    using OSMSElementType = Bentley.DgnPlatformNET.MSElementType;

    /// <summary>
    /// This is the NavigatorControl class. 
    /// This  control provides a managed .NET treeview which displays a classification of all the objects in the model.
    ///
    /// This demonstrates building a real tool.
    /// </summary>
    public class NavigatorControl : UserControl
    {
        #region Fields

        private System.Windows.Forms.ImageList treeviewImageList;
        private Bentley.UI.Controls.WinForms.MultiSelectTreeView treeview;
        private String m_options = null;                // Option values passed in - this control can be used multiple times each with their own options

        /// <summary>
        /// This subclass of the multi-select tree view clears the TVS_NOTOOLTIPS style so node tooltips can be shown
        /// </summary>
        private class CifMultiSelectTreeView : Bentley.UI.Controls.WinForms.MultiSelectTreeView
        {
            protected override CreateParams CreateParams
            {
                get
                {
                    CreateParams cp = base.CreateParams;
                    cp.Style &= ~0x00000080;
                    return cp;
                }
            }
        }

        /// <summary>
        /// Placeholder child so that a node can be expanded before its children are loaded
        /// </summary>
        private class DummyNode : TreeNode
        {
        }

        /// <summary>
        /// TreeNode that wraps a NavigationNode
        /// </summary>
        private class NCTreeNode : TreeNode
        {
            private NavigationNode m_navNode;

            public NavigationNode NavNode
            {
                get { return m_navNode; }
            }

            private bool m_uniqueNode = true;

            public NCTreeNode(NavigationNode navNode)
                : base(navNode.GetDisplayName())
            {
                m_navNode = navNode;
                CreateNode();
            }

            public NCTreeNode(NavigationNode navNode, bool uniqueNode)
                : base(navNode.GetDisplayName())
            {
                m_navNode = navNode;
                m_uniqueNode = uniqueNode;
                CreateNode();
            }

            private void CreateNode()
            {
                ForeColor = m_navNode.GetForegroundColor();
                BackColor = m_navNode.GetBackgroundColor();
                ImageIndex = m_navNode.GetImageIndex();
                if (!m_uniqueNode)
                {
                    ForeColor = System.Drawing.Color.DarkGray;
                }
                if (m_uniqueNode && m_navNode.CanHaveChildren())
                {
                    Nodes.Add(new DummyNode());
                }
            }
        }

        public const int IMAGE_ID_BLANK = 0;
        public const int IMAGE_ID_CLASS = 1;
        public const int IMAGE_ID_BACKWARD_ARROW = 2;
        public const int IMAGE_ID_FORWARD_ARROW = 3;

        private const string s_imageNameBlank = "IMAGE_NAME_BLANK";
        private const string s_imageNameClass = "IMAGE_NAME_CLASS";
        private const string s_imageNameBackwardArrow = "IMAGE_NAME_BACKWARD_ARROW";
        private const string s_imageNameForwardArrow = "IMAGE_NAME_FORWARD_ARROW";

        public const int TOOLBAR_REFRESH = 0;
        public const int TOOLBAR_VIEW = 1;
        public const int TOOLBAR_EC = 2;
        public const int TOOLBAR_PRESENTATION = 3;
        public const int TOOLBAR_DUMP = 4;
        public const int TOOLBAR_OBJECTKEY = 5;
        public const int TOOLBAR_IMAGES = 6;
        public const int TOOLBAR_ZOOM = 7;
        public const int TOOLBAR_SELECTTREE = 8;
        public const int TOOLBAR_SELECTGEOMETRY = 9;
        public const int TOOLBAR_SAVE = 10;
        public const int TOOLBAR_DELETE = 11;
        public const int TOOLBAR_FIND = 12;
        public const int TOOLBAR_OBJECTCHECKING = 13;
        public const int TOOLBAR_REPAIRRELATIONSHIPS = 14;
        public const int TOOLBAR_REPAIRBYTREE = 15;

        private const string s_xmlSettingsFile = "ObjectModelBrowser";
        private const string s_rootNodeName = "ROOT";

        Bentley.RalmeNo.UI.Controls.PropertyGrid m_propertyPan;
        private IObjectAgenda m_agenda = null;      // used for interactions and zooms

        private XmlSettings m_formSettings = new XmlSettings(s_xmlSettingsFile);
        private System.Windows.Forms.ToolStrip toolStrip;
        private System.Windows.Forms.ToolStripButton refreshButton;
        private System.Windows.Forms.SplitContainer splitContainer;
        private System.Windows.Forms.ContextMenuStrip contextMenu;
        private System.Windows.Forms.ToolStripMenuItem refreshReportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem refreshToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripMenuItem zoomToToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton viewButton;
        private System.Windows.Forms.ToolStripButton ecButton;
        private System.Windows.Forms.ToolStripButton deleteButton;
        private System.Windows.Forms.ToolStripButton objectKeyButton;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton zoomButton;
        private System.Windows.Forms.ToolStripButton selectNodeButton;
        private System.Windows.Forms.ToolStripButton selectGeometryButton;
        private System.Windows.Forms.ToolStripButton imagesButton;
        private System.Windows.Forms.ToolStripMenuItem deleteToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripButton presentationButton;
        private System.Windows.Forms.ToolStripButton dumpButton;
        private System.Windows.Forms.TextBox dumpTextBox;
        private System.Windows.Forms.ToolStripButton saveButton;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;
        private System.Windows.Forms.ToolStripTextBox searchTextBox;
        private System.Windows.Forms.ToolStripButton findButton;
        private String m_saveFolder = "";
        private ToolStripButton objectCheckingButton;
        private ToolStripButton objectRepairRalationshipsButton;
        private ToolStripButton objectRepairByTreeButton;
        private ToolStripSeparator toolStripSeparator8;

        private IObjectSpace m_objectSpace;
        #endregion Fields

        /// <summary>
        /// Create the NavigatorControl
        /// </summary>
        public NavigatorControl(IObjectSpace objectSpace) : this(objectSpace, null)
        {
        }

        /// <summary>
        /// Return a navigator control that goes along with specified option string
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="options"></param>
        public NavigatorControl(IObjectSpace objectSpace, String options)
        {
            m_options = options;
            m_objectSpace = objectSpace;
            InitializeComponent();			

            IObjectAgendaFactory factory = ServiceManager.Instance.GetService<IObjectAgendaFactory>();
            m_agenda = factory.GetNewObjectAgenda();

            // Add in the EC Property Pan
            m_propertyPan = new Bentley.RalmeNo.UI.Controls.PropertyGrid();
            m_propertyPan.Parent = splitContainer.Panel2;
            m_propertyPan.Dock = DockStyle.Fill;
        }

        /// <summary>
        /// Option values passed in for this control
        /// </summary>
        public string Options
        {
            get { return m_options; }
            set { m_options = value; }
        }

        /// <summary>
        /// Remove objects on exit
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        #region UINavigatorControl

        #region Component Designer generated code
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NavigatorControl));
			this.treeviewImageList = new System.Windows.Forms.ImageList(this.components);
			this.toolStrip = new System.Windows.Forms.ToolStrip();
			this.refreshButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.viewButton = new System.Windows.Forms.ToolStripButton();
			this.objectKeyButton = new System.Windows.Forms.ToolStripButton();
			this.imagesButton = new System.Windows.Forms.ToolStripButton();
			this.objectCheckingButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.ecButton = new System.Windows.Forms.ToolStripButton();
			this.presentationButton = new System.Windows.Forms.ToolStripButton();
			this.dumpButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.zoomButton = new System.Windows.Forms.ToolStripButton();
			this.selectNodeButton = new System.Windows.Forms.ToolStripButton();
			this.selectGeometryButton = new System.Windows.Forms.ToolStripButton();
			this.saveButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.deleteButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
			this.searchTextBox = new System.Windows.Forms.ToolStripTextBox();
			this.findButton = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
			this.objectRepairRalationshipsButton = new System.Windows.Forms.ToolStripButton();
			this.objectRepairByTreeButton = new System.Windows.Forms.ToolStripButton();
			this.splitContainer = new System.Windows.Forms.SplitContainer();
			this.dumpTextBox = new System.Windows.Forms.TextBox();
			this.contextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.refreshReportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.refreshToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
			this.zoomToToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
			this.deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStrip.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer)).BeginInit();
			this.splitContainer.Panel2.SuspendLayout();
			this.splitContainer.SuspendLayout();
			this.contextMenu.SuspendLayout();
			this.SuspendLayout();
			// 
			// treeviewImageList
			// 
			this.treeviewImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.treeviewImageList.ImageSize = new System.Drawing.Size(16, 16);
			this.treeviewImageList.TransparentColor = System.Drawing.Color.Fuchsia;
			// 
			// toolStrip
			// 
			this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.refreshButton,
            this.toolStripSeparator1,
            this.viewButton,
            this.objectKeyButton,
            this.imagesButton,
            this.objectCheckingButton,
            this.toolStripSeparator4,
            this.ecButton,
            this.presentationButton,
            this.dumpButton,
            this.toolStripSeparator2,
            this.zoomButton,
            this.selectNodeButton,
            this.selectGeometryButton,
            this.saveButton,
            this.toolStripSeparator3,
            this.deleteButton,
            this.toolStripSeparator5,
            this.toolStripLabel1,
            this.searchTextBox,
            this.findButton,
            this.toolStripSeparator8,
            this.objectRepairRalationshipsButton,
            this.objectRepairByTreeButton});
			this.toolStrip.Location = new System.Drawing.Point(0, 0);
			this.toolStrip.Name = "toolStrip";
			this.toolStrip.Size = new System.Drawing.Size(588, 25);
			this.toolStrip.TabIndex = 2;
			this.toolStrip.Text = "toolStrip1";
			// 
			// refreshButton
			// 
			this.refreshButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.refreshButton.Image = ((System.Drawing.Image)(resources.GetObject("refreshButton.Image")));
			this.refreshButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.refreshButton.Name = "refreshButton";
			this.refreshButton.Size = new System.Drawing.Size(23, 22);
			this.refreshButton.ToolTipText = "Refresh";
			this.refreshButton.Click += new System.EventHandler(this.refreshButton_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// viewButton
			// 
			this.viewButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.viewButton.Image = ((System.Drawing.Image)(resources.GetObject("viewButton.Image")));
			this.viewButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.viewButton.Name = "viewButton";
			this.viewButton.Size = new System.Drawing.Size(23, 22);
			this.viewButton.ToolTipText = "Property Pane Location";
			this.viewButton.Click += new System.EventHandler(this.viewButton_Click);
			// 
			// objectKeyButton
			// 
			this.objectKeyButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.objectKeyButton.Image = ((System.Drawing.Image)(resources.GetObject("objectKeyButton.Image")));
			this.objectKeyButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.objectKeyButton.Name = "objectKeyButton";
			this.objectKeyButton.Size = new System.Drawing.Size(23, 22);
			this.objectKeyButton.Click += new System.EventHandler(this.objectKeyButton_Click);
			// 
			// imagesButton
			// 
			this.imagesButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.imagesButton.Image = ((System.Drawing.Image)(resources.GetObject("imagesButton.Image")));
			this.imagesButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.imagesButton.Name = "imagesButton";
			this.imagesButton.Size = new System.Drawing.Size(23, 22);
			this.imagesButton.Click += new System.EventHandler(this.imagesButton_Click);
			// 
			// objectCheckingButton
			// 
			this.objectCheckingButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.objectCheckingButton.Image = ((System.Drawing.Image)(resources.GetObject("objectCheckingButton.Image")));
			this.objectCheckingButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.objectCheckingButton.Name = "objectCheckingButton";
			this.objectCheckingButton.Size = new System.Drawing.Size(23, 22);
			this.objectCheckingButton.Click += new System.EventHandler(this.objectCheckingButton_Click);
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(6, 25);
			// 
			// ecButton
			// 
			this.ecButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.ecButton.Image = ((System.Drawing.Image)(resources.GetObject("ecButton.Image")));
			this.ecButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.ecButton.Name = "ecButton";
			this.ecButton.Size = new System.Drawing.Size(23, 22);
			this.ecButton.ToolTipText = "Show ECInstance Data";
			this.ecButton.Click += new System.EventHandler(this.ecButton_Click);
			// 
			// presentationButton
			// 
			this.presentationButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.presentationButton.Image = ((System.Drawing.Image)(resources.GetObject("presentationButton.Image")));
			this.presentationButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.presentationButton.Name = "presentationButton";
			this.presentationButton.Size = new System.Drawing.Size(23, 22);
			this.presentationButton.ToolTipText = "Show Presentation Data";
			this.presentationButton.Click += new System.EventHandler(this.presentationButton_Click);
			// 
			// dumpButton
			// 
			this.dumpButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.dumpButton.Image = ((System.Drawing.Image)(resources.GetObject("dumpButton.Image")));
			this.dumpButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.dumpButton.Name = "dumpButton";
			this.dumpButton.Size = new System.Drawing.Size(23, 22);
			this.dumpButton.ToolTipText = "Show ECDump Data";
			this.dumpButton.Click += new System.EventHandler(this.dumpButton_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
			// 
			// zoomButton
			// 
			this.zoomButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.zoomButton.Image = ((System.Drawing.Image)(resources.GetObject("zoomButton.Image")));
			this.zoomButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.zoomButton.Name = "zoomButton";
			this.zoomButton.Size = new System.Drawing.Size(23, 22);
			this.zoomButton.Click += new System.EventHandler(this.zoomButton_Click);
			// 
			// selectNodeButton
			// 
			this.selectNodeButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.selectNodeButton.Image = ((System.Drawing.Image)(resources.GetObject("selectNodeButton.Image")));
			this.selectNodeButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.selectNodeButton.Name = "selectNodeButton";
			this.selectNodeButton.Size = new System.Drawing.Size(23, 22);
			this.selectNodeButton.ToolTipText = "Identify Tree Node for Selected Geometry";
			this.selectNodeButton.Click += new System.EventHandler(this.selectNodeButton_Click);
			// 
			// selectGeometryButton
			// 
			this.selectGeometryButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.selectGeometryButton.Image = ((System.Drawing.Image)(resources.GetObject("selectGeometryButton.Image")));
			this.selectGeometryButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.selectGeometryButton.Name = "selectGeometryButton";
			this.selectGeometryButton.Size = new System.Drawing.Size(23, 22);
			this.selectGeometryButton.ToolTipText = "Identify Geometry for Selected Tree Node";
			this.selectGeometryButton.Click += new System.EventHandler(this.selectGeometryButton_Click);
			// 
			// saveButton
			// 
			this.saveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.saveButton.Image = ((System.Drawing.Image)(resources.GetObject("saveButton.Image")));
			this.saveButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.saveButton.Name = "saveButton";
			this.saveButton.Size = new System.Drawing.Size(23, 22);
			this.saveButton.ToolTipText = "Save Dump Text To...";
			this.saveButton.Click += new System.EventHandler(this.saveButton_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
			// 
			// deleteButton
			// 
			this.deleteButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.deleteButton.Image = ((System.Drawing.Image)(resources.GetObject("deleteButton.Image")));
			this.deleteButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.deleteButton.Name = "deleteButton";
			this.deleteButton.Size = new System.Drawing.Size(23, 22);
			this.deleteButton.Text = "Delete";
			this.deleteButton.Visible = false;
			this.deleteButton.Click += new System.EventHandler(this.deleteButton_Click);
			// 
			// toolStripSeparator5
			// 
			this.toolStripSeparator5.Name = "toolStripSeparator5";
			this.toolStripSeparator5.Size = new System.Drawing.Size(6, 25);
			// 
			// toolStripLabel1
			// 
			this.toolStripLabel1.Name = "toolStripLabel1";
			this.toolStripLabel1.Size = new System.Drawing.Size(33, 22);
			this.toolStripLabel1.Text = "Find:";
			// 
			// searchTextBox
			// 
			this.searchTextBox.MaxLength = 256;
			this.searchTextBox.Name = "searchTextBox";
			this.searchTextBox.Size = new System.Drawing.Size(100, 25);
			this.searchTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.searchTextBox_KeyPress);
			this.searchTextBox.KeyUp += new System.Windows.Forms.KeyEventHandler(this.searchTextBox_KeyUp);
			// 
			// findButton
			// 
			this.findButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.findButton.Image = ((System.Drawing.Image)(resources.GetObject("findButton.Image")));
			this.findButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.findButton.Name = "findButton";
			this.findButton.Size = new System.Drawing.Size(23, 22);
			this.findButton.ToolTipText = "Find Next";
			this.findButton.Click += new System.EventHandler(this.findButton_Click);
			// 
			// toolStripSeparator8
			// 
			this.toolStripSeparator8.Name = "toolStripSeparator8";
			this.toolStripSeparator8.Size = new System.Drawing.Size(6, 25);
			// 
			// objectRepairRalationshipsButton
			// 
			this.objectRepairRalationshipsButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.objectRepairRalationshipsButton.Image = ((System.Drawing.Image)(resources.GetObject("objectRepairRalationshipsButton.Image")));
			this.objectRepairRalationshipsButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.objectRepairRalationshipsButton.Name = "objectRepairRalationshipsButton";
			this.objectRepairRalationshipsButton.Size = new System.Drawing.Size(23, 22);
			this.objectRepairRalationshipsButton.Text = "Repair";
			this.objectRepairRalationshipsButton.ToolTipText = "Repair Relationships";
			this.objectRepairRalationshipsButton.Visible = false;
			this.objectRepairRalationshipsButton.Click += new System.EventHandler(this.objectRepairButton_Click);
			// 
			// objectRepairByTreeButton
			// 
			this.objectRepairByTreeButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.objectRepairByTreeButton.Image = ((System.Drawing.Image)(resources.GetObject("objectRepairByTreeButton.Image")));
			this.objectRepairByTreeButton.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.objectRepairByTreeButton.Name = "objectRepairByTreeButton";
			this.objectRepairByTreeButton.Size = new System.Drawing.Size(23, 22);
			this.objectRepairByTreeButton.Text = "Repair Tree";
			this.objectRepairByTreeButton.ToolTipText = "Repair Objects via Tree";
			this.objectRepairByTreeButton.Visible = false;
			this.objectRepairByTreeButton.Click += new System.EventHandler(this.objectRepairByTreeButton_Click);
			// 
			// splitContainer
			// 
			this.splitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
			this.splitContainer.Location = new System.Drawing.Point(0, 25);
			this.splitContainer.Name = "splitContainer";
			// 
			// splitContainer.Panel2
			// 
			this.splitContainer.Panel2.Controls.Add(this.dumpTextBox);
			this.splitContainer.Size = new System.Drawing.Size(588, 405);
			this.splitContainer.SplitterDistance = 392;
			this.splitContainer.TabIndex = 3;
			// 
			// dumpTextBox
			// 
			this.dumpTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dumpTextBox.Location = new System.Drawing.Point(0, 0);
			this.dumpTextBox.Multiline = true;
			this.dumpTextBox.Name = "dumpTextBox";
			this.dumpTextBox.ReadOnly = true;
			this.dumpTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.dumpTextBox.Size = new System.Drawing.Size(192, 405);
			this.dumpTextBox.TabIndex = 0;
			this.dumpTextBox.Visible = false;
			// 
			// contextMenu
			// 
			this.contextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.refreshReportToolStripMenuItem,
            this.refreshToolStripMenuItem,
            this.toolStripSeparator7,
            this.zoomToToolStripMenuItem,
            this.toolStripSeparator6,
            this.deleteToolStripMenuItem});
			this.contextMenu.Name = "contextMenu";
			this.contextMenu.Size = new System.Drawing.Size(152, 104);
			// 
			// refreshReportToolStripMenuItem
			// 
			this.refreshReportToolStripMenuItem.Name = "refreshReportToolStripMenuItem";
			this.refreshReportToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
			this.refreshReportToolStripMenuItem.Text = "Refresh Report";
			this.refreshReportToolStripMenuItem.Click += new System.EventHandler(this.refreshReportToolStripMenuItem_Click);
			// 
			// refreshToolStripMenuItem
			// 
			this.refreshToolStripMenuItem.Name = "refreshToolStripMenuItem";
			this.refreshToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
			this.refreshToolStripMenuItem.Text = "Refresh";
			this.refreshToolStripMenuItem.Click += new System.EventHandler(this.refreshToolStripMenuItem_Click);
			// 
			// toolStripSeparator7
			// 
			this.toolStripSeparator7.Name = "toolStripSeparator7";
			this.toolStripSeparator7.Size = new System.Drawing.Size(148, 6);
			// 
			// zoomToToolStripMenuItem
			// 
			this.zoomToToolStripMenuItem.Name = "zoomToToolStripMenuItem";
			this.zoomToToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
			this.zoomToToolStripMenuItem.Text = "Zoom To";
			this.zoomToToolStripMenuItem.Click += new System.EventHandler(this.zoomToToolStripMenuItem_Click);
			// 
			// toolStripSeparator6
			// 
			this.toolStripSeparator6.Name = "toolStripSeparator6";
			this.toolStripSeparator6.Size = new System.Drawing.Size(148, 6);
			this.toolStripSeparator6.Visible = false;
			// 
			// deleteToolStripMenuItem
			// 
			this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
			this.deleteToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
			this.deleteToolStripMenuItem.Text = "Delete";
			this.deleteToolStripMenuItem.Visible = false;
			this.deleteToolStripMenuItem.Click += new System.EventHandler(this.deleteToolStripMenuItem_Click);
			// 
			// NavigatorControl
			// 
			this.Controls.Add(this.splitContainer);
			this.Controls.Add(this.toolStrip);
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Name = "NavigatorControl";
			this.Size = new System.Drawing.Size(588, 430);
			this.Load += new System.EventHandler(this.NavigatorControl_Load);
			this.toolStrip.ResumeLayout(false);
			this.toolStrip.PerformLayout();
			this.splitContainer.Panel2.ResumeLayout(false);
			this.splitContainer.Panel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer)).EndInit();
			this.splitContainer.ResumeLayout(false);
			this.contextMenu.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

        }
        #endregion

		/// <summary>
		/// this must be done after the rest of the UI is set up
		/// </summary>
		private void NavigatorControl_Load(object sender, EventArgs e)
		{
			// Add in the General Data Tree
			treeview = new CifMultiSelectTreeView();
			treeview.AllowMultiSelect = false;
			treeview.TreeViewNodeSorter = new TreeSorter();
			treeview.BeforeExpand += treeview_BeforeExpand;
			treeview.MultiSelectChanged += treeview_MultiSelectChanged;
			treeview.MouseMove += treeview_MouseMove;

			// Set up the images
			treeviewImageList.Images.Add(s_imageNameBlank, Resources.Blank);
			treeviewImageList.Images.Add(s_imageNameClass, Resources.Class);
			treeviewImageList.Images.Add(s_imageNameBackwardArrow, Resources.Backward);
			treeviewImageList.Images.Add(s_imageNameForwardArrow, Resources.Forward);

			treeview.Parent = splitContainer.Panel1;
			treeview.Dock = DockStyle.Fill;
			treeview.CheckBoxes = false;
			treeview.BackColor = Color.White; // Doing this prevents the blue from lingering when it loses focus
			treeview.Show();

			treeview.MouseUp += new MouseEventHandler(treeview_MouseUp);
			treeview.FullRowSelect = true;
			treeview.ShowNodeToolTips = true;

			// ** Configure panes

			// Restore the user optons
			try
			{
				bool horizontal = Convert.ToBoolean(m_formSettings.GetStringFromSettings("splitContainer.Horizontal", "true"));
				splitContainer.Panel2Collapsed = Convert.ToBoolean(m_formSettings.GetStringFromSettings("splitContainer.Panel2Collapsed", "true"));
				if (horizontal)
					splitContainer.Orientation = Orientation.Horizontal;
				else
					splitContainer.Orientation = Orientation.Vertical;

				ecButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("ecButton.Checked", "true"));
				presentationButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("presentationButton.Checked", "false"));
				dumpButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("dumpButton.Checked", "false"));
				objectKeyButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("objectKeyButton.Checked", "false"));
				imagesButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("imagesButton.Checked", "false"));
				zoomButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("zoomButton.Checked", "false"));
				objectCheckingButton.Checked = Convert.ToBoolean(m_formSettings.GetStringFromSettings("objectCheckingButton.Checked", "false"));
				m_saveFolder = m_formSettings.GetStringFromSettings("SaveFolder", @"C:\");
			}
			catch
			{
			}

			SetToolbarButton(TOOLBAR_REFRESH);
			SetToolbarButton(TOOLBAR_VIEW);
			SetToolbarButton(TOOLBAR_EC);
			SetToolbarButton(TOOLBAR_PRESENTATION);
			SetToolbarButton(TOOLBAR_DUMP);
			SetToolbarButton(TOOLBAR_OBJECTKEY);
			SetToolbarButton(TOOLBAR_IMAGES);
			SetToolbarButton(TOOLBAR_ZOOM);
			SetToolbarButton(TOOLBAR_SELECTTREE);
			SetToolbarButton(TOOLBAR_SELECTGEOMETRY);
			SetToolbarButton(TOOLBAR_SAVE);
			SetToolbarButton(TOOLBAR_DELETE);
			SetToolbarButton(TOOLBAR_FIND);
			SetToolbarButton(TOOLBAR_OBJECTCHECKING);
			SetToolbarButton(TOOLBAR_REPAIRRELATIONSHIPS);
            SetToolbarButton(TOOLBAR_REPAIRBYTREE);
			dumpTextBox.Visible = ShowDumpData;
			saveButton.Enabled = ShowDumpData;

			UpdateTree();
		}

		private void treeview_MouseMove(object sender, MouseEventArgs e)
		{
			TreeNode hoverNode = treeview.GetNodeAt(e.X, e.Y);
			if (hoverNode != null && string.IsNullOrEmpty(hoverNode.ToolTipText))
			{
				// fetch tooltip text the first time the mouse enters the node
				NCTreeNode ncNode = hoverNode as NCTreeNode;
				BaseObjectNode baseObjectNode = (ncNode == null ? null : ncNode.NavNode) as BaseObjectNode;
				hoverNode.ToolTipText = (baseObjectNode == null ? null : baseObjectNode.GetTooltipText());
			}
		}

		private void treeview_BeforeExpand(object sender, TreeViewCancelEventArgs e)
		{
			NCTreeNode parent = e.Node as NCTreeNode;

			// Is this the first time on a dummy node???
			if (parent != null && parent.Nodes.Count == 1 && parent.Nodes[0] is DummyNode)
			{
				parent.Nodes.Clear();	// Remove the dummy node

				foreach (NavigationNode child in parent.NavNode.GetChildren())
				{
					bool uniqueNode = true;
					if (child is BaseObjectNode && child.GetKey() != null)
					{
						// Check that the node is not part of the heritage - if so don't expand
						NCTreeNode temp = parent;
						do
						{
							temp = temp.Parent as NCTreeNode;
							if (temp != null)
							{
								BaseObjectNode objNav = temp.NavNode as BaseObjectNode;
								if (objNav != null && objNav.GetKey().Equals(child.GetKey()))
								{
									uniqueNode = false;
									break;
								}
							}
						} while (temp != null);
					}
					parent.Nodes.Add(new NCTreeNode(child, uniqueNode));
				}
			}
		}

		void treeview_MouseUp(object sender, MouseEventArgs e)
		{
			bool menu = false;

			if (e.Button == MouseButtons.Right && treeview.SelectedNodes != null && treeview.SelectedNodes.Count == 1)
			{
				NCTreeNode ncNode = treeview.SelectedNodes[0] as NCTreeNode;
				if (ncNode != null && ncNode.NavNode is BaseObjectNode)
				{
					menu = true;
				}

				zoomToToolStripMenuItem.Enabled = menu;
				contextMenu.Show(this, e.Location);
			}
		}

		#endregion UINavigatorControl

		void treeview_MultiSelectChanged(object senderIn, MultiSelectTreeViewEventArgs eventArgsIn)
		{
			SelectedTreeNodeCollection nodes = (SelectedTreeNodeCollection)eventArgsIn.Nodes;

			if (nodes != null && nodes.Count == 1)
			{
				NCTreeNode ncNode = nodes[0] as NCTreeNode;
				deleteButton.Enabled = ncNode.NavNode is BaseObjectNode || ncNode.NavNode is RelationShipNode;
				deleteToolStripMenuItem.Enabled = deleteButton.Enabled;
			}
			else
			{
				deleteButton.Enabled = false;
				deleteToolStripMenuItem.Enabled = false;
			}

			if (!splitContainer.Panel2Collapsed)
			{
				UpdateInformationPane();
			}

			if (ZoomToGeometry)
			{
				m_agenda.Clear();
				SelectNodeGeometry(nodes);
			}
		}

		#region ContextMenuClickHandlers
		private void refreshToolStripMenuItem_Click(object sender, EventArgs e)
		{
			UpdateTree();
		}

		private void refreshReportToolStripMenuItem_Click(object sender, EventArgs e)
		{
			if (treeview.SelectedNodes != null && treeview.SelectedNodes.Count == 1)
			{
				BaseObjectNode baseNode = GetNavigatorNodeForTreeNode(treeview.SelectedNodes[0]) as BaseObjectNode;
				if (baseNode != null)
				{
					dumpTextBox.Text = string.Empty;
					object element = m_objectSpace.GetObject(baseNode.GetKey());

					ModelIntegrityReport report = m_objectSpace.RefetchInstanceReport(element);

					// Show the report
					if (ShowObjectChecking && report != null)
					{
						StringBuilder sb = new StringBuilder();
						StringWriter sw = new StringWriter(sb);
						report.Dump(sw);
						dumpTextBox.Text = sb.ToString();
					}
				}
			}
		}

		private void zoomToToolStripMenuItem_Click(object sender, EventArgs e)
		{
			SelectNodeGeometry(treeview.SelectedNodes);
		}

		private void errorToolStripMenuItem_Click(object sender, EventArgs e)
		{
			SelectNodeGeometry(treeview.SelectedNodes);
		}

		private void deleteToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DeleteSelected();
		}
		#endregion

		#region ToolBarClickHandlers
		private void refreshButton_Click(object sender, EventArgs e)
		{
			UpdateTree();
		}

		private void viewButton_Click(object sender, EventArgs e)
		{
			if (splitContainer.Panel2Collapsed)
			{
				splitContainer.Orientation = Orientation.Vertical;
				splitContainer.Panel2Collapsed = false;
            }
			else if (splitContainer.Orientation == Orientation.Vertical)
			{
				splitContainer.Orientation = Orientation.Horizontal;
			}
			else
			{
				splitContainer.Panel2Collapsed = true;
			}

			SetToolbarButton(TOOLBAR_VIEW);

			UpdateInformationPane();
		}

		public bool ShowECData								// return whether to show ECData when user selects a node in tree
		{
			get { return ecButton.Checked; }
		}
		private void ecButton_Click(object sender, EventArgs e)
		{
			if (!ShowECData)
			{
				// Radiobutton behavior
				ecButton.Checked = true;
				presentationButton.Checked = false;
				dumpButton.Checked = false;
				dumpTextBox.Visible = false;
				saveButton.Enabled = false;

				UpdateInformationPane();
			}

		}

		public bool ShowPresentationData				// return whether to show Presentation Data when user selects a node in tree
		{
			get { return presentationButton.Checked; }
		}
		private void presentationButton_Click(object sender, EventArgs e)
		{
			if (!ShowPresentationData)
			{
				ecButton.Checked = false;
				presentationButton.Checked = true;
				dumpButton.Checked = false;
				dumpTextBox.Visible = false;
				saveButton.Enabled = false;

				UpdateInformationPane();
			}
		}

		public bool ShowDumpData								// return whether to show ECDump Data when user selects a node in tree
		{
			get { return dumpButton.Checked; }
		}
		private void dumpButton_Click(object sender, EventArgs e)
		{
			if (!ShowDumpData)
			{
				// Radiobutton behavior
				ecButton.Checked = false;
				presentationButton.Checked = false;
				dumpButton.Checked = true;
				dumpTextBox.Visible = true;
				saveButton.Enabled = true;

				UpdateInformationPane();
			}
		}

		public bool ShowObjectKey								// return whether to show ObjectKey if present in tree
		{
			get { return !objectKeyButton.Checked; }
		}
		private void objectKeyButton_Click(object sender, EventArgs e)
		{
			objectKeyButton.Checked = !objectKeyButton.Checked;
			SetToolbarButton(TOOLBAR_OBJECTKEY);

			foreach (TreeNode node in treeview.Nodes)
			{
				UpdateName(node);
			}
		}
		private void UpdateName(TreeNode node)
		{
			NCTreeNode ncNode = node as NCTreeNode;
			if (ncNode != null)
			{
				BaseObjectNode navNode = ncNode.NavNode as BaseObjectNode;
				if (navNode != null)
				{
					node.Text = navNode.GetDisplayName();
				}
			}

			foreach (TreeNode child in node.Nodes)
			{
				UpdateName(child);
			}
		}

		public bool ShowTreeImages								// return whether to show TreeImages
		{
			get { return imagesButton.Checked; }
		}
		private void imagesButton_Click(object sender, EventArgs e)
		{
			imagesButton.Checked = !imagesButton.Checked;
			SetToolbarButton(TOOLBAR_IMAGES);
		}

		public bool ShowObjectChecking								// return whether to show Checking
		{
			get { return objectCheckingButton.Checked; }
		}
		private void objectCheckingButton_Click(object sender, EventArgs e)
		{
			objectCheckingButton.Checked = !objectCheckingButton.Checked;
			SetToolbarButton(TOOLBAR_OBJECTCHECKING);

			if (objectCheckingButton.Checked)
			{
				dumpTextBox.Visible = true;
				ecButton.Checked = false;
				presentationButton.Checked = false;
				dumpButton.Checked = true;
				saveButton.Enabled = true;
			}

			foreach (TreeNode node in treeview.Nodes)
			{
				UpdateColor(node);
			}

			UpdateInformationPane();
		}
		private void UpdateColor(TreeNode node)
		{
			NCTreeNode ncNode = node as NCTreeNode;
			if (ncNode != null)
			{
				ClassNode classNode = ncNode.NavNode as ClassNode;
				if (classNode != null)
				{
					node.ForeColor = classNode.GetForegroundColor();
				}
				else
				{
					BaseObjectNode navNode = ncNode.NavNode as BaseObjectNode;
					if (navNode != null)
					{
						node.ForeColor = navNode.GetForegroundColor();
					}
				}
			}

			foreach (TreeNode child in node.Nodes)
			{
				UpdateColor(child);
			}
		}

		public bool ZoomToGeometry								// return whether to zoom when user selects a node in tree
		{
			get { return zoomButton.Checked; }
		}
		private void zoomButton_Click(object sender, EventArgs e)
		{
			zoomButton.Checked = !zoomButton.Checked;
			SetToolbarButton(TOOLBAR_ZOOM);
			m_agenda.Clear();
			if (ZoomToGeometry)
			{
				SelectNodeGeometry(treeview.SelectedNodes);
			}
		}

		private void selectNodeButton_Click(object sender, EventArgs e)
		{
			ObjectSelectionCriteria selectionCriteria = new ObjectSelectionCriteria(true);
			ISelectionSetManager selectionManager = ServiceManager.Instance.GetService<ISelectionSetManager>();

			if (selectionManager.IsActive)
			{
				// When I select an element I should zoom to the tree node
				NCTreeNode foundNode = null;
				foreach (ObjectKey key in selectionManager.GetMatchingObjects(selectionCriteria))
				{
					object element = m_objectSpace.GetObject(key);
					if (element != null)
					{
						string className = m_objectSpace.GetECClass(element.GetType()).Name;
						if (className != null && className.Length > 0)
						{
							NCTreeNode root = treeview.Nodes[0] as NCTreeNode;       // root node
							NCTreeNode parent = null;
							foreach (NCTreeNode node in root.Nodes)
							{
								if (node.Text.Equals(className, StringComparison.CurrentCulture))
								{
									parent = node;
									break;
								}
							}
							if (parent != null)
							{
								// Need to expand the node to find the element
								if (!parent.IsExpanded)
								{
									parent.Expand();
								}

								foreach (NCTreeNode child in parent.Nodes)
								{
									BaseObjectNode baseNode = child.NavNode as BaseObjectNode;
									if (baseNode != null && baseNode.NodeObjectKey.Equals(key))
									{
										foundNode = child;
										break;
									}
								}
							}
						}
					}
				}

				treeview.SelectedNodes.Clear();
				if (foundNode != null)
				{
					treeview.SelectedNodes.Add(foundNode);      // zooms
				}
			}
		}

		// For each selected element, locate geometry and display it hilited
		private void selectGeometryButton_Click(object sender, EventArgs e)
		{
			ISelectionSetManager selectionManager = ServiceManager.Instance.GetService<ISelectionSetManager>();

			if (treeview.SelectedNodes != null && treeview.SelectedNodes.Count == 1)
			{
				BaseObjectNode baseNode = (treeview.SelectedNodes[0] as NCTreeNode).NavNode as BaseObjectNode;
				if (baseNode != null)
				{
					selectionManager.EmptyAll();
					selectionManager.AddObject(baseNode.GetKey());
				}
			}
		}

		// Saves the dump text to a file chosen by the user
		private void saveButton_Click(object sender, EventArgs e)
		{
			SaveFileDialog dialog = new SaveFileDialog();
			dialog.Filter = StringLocalizer.Instance.GetLocalizedString("SaveAsText");
			dialog.Title = StringLocalizer.Instance.GetLocalizedString("SaveDumpTextTo");
			dialog.InitialDirectory = m_saveFolder;
			if (dialog.ShowDialog() == DialogResult.OK)
			{
				try
				{
					System.IO.File.WriteAllText(dialog.FileName, dumpTextBox.Text);
					m_saveFolder = Path.GetDirectoryName(dialog.FileName);
				}
				catch
				{
				}
			}
		}

		private void deleteButton_Click(object sender, EventArgs e)
		{
			DeleteSelected();
		}

		private void searchTextBox_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == 13 || e.KeyChar == '\r')
			{
				LocateSearchResults();
			}
			else
			{
				if (m_searchResults.Count > 0)
				{
					if (Char.IsLetterOrDigit(e.KeyChar) || e.KeyChar == 46 || e.KeyChar == 8)    // letter, number, dot or backspace
					{
						m_searchResults.Clear();
					}
				}
			}
		}

		private void searchTextBox_KeyUp(object sender, KeyEventArgs e)
		{
			searchTextBox.ToolTipText = searchTextBox.Text;
		}

		private void findButton_Click(object sender, EventArgs e)
		{
			if (m_searchResults.Count <= 0)
			{
				LocateSearchResults();
			}
			else
			{
				LocateNextSearchResult();
			}
		}

		private void objectRepairButton_Click(object sender, EventArgs e)
		{
			RepairAll();
			UpdateTree();
			UpdateInformationPane();
		}

		private void objectRepairByTreeButton_Click(object sender, EventArgs e)
		{
			IList<ObjectKey> deletionCandidates = new List<ObjectKey>();
			findCandidates(treeview.Nodes, deletionCandidates);

			foreach (ObjectKey key in deletionCandidates)
			{
				object element = m_objectSpace.GetObject(key);

				if (element != null)
				{
					m_objectSpace.MarkForDeletion(element);
					try
					{
						m_objectSpace.PersistChanges(element);
					}
					catch
					{
					}
				}
			}

			UpdateTree();
			UpdateInformationPane();
		}

		NavigationNode GetNavigatorNodeForTreeNode(TreeNode treeNode)
		{
			NCTreeNode ncNode = treeNode as NCTreeNode;
			if (ncNode == null)
			{
				return null;
			}

			return ncNode.NavNode;
		}

		void findCandidates(TreeNodeCollection parentNodes, IList<ObjectKey> deletionCandidates)
		{
			foreach (TreeNode node in parentNodes)
			{
                findCandidates(node.Nodes, deletionCandidates);

				BaseObjectNode baseNode = GetNavigatorNodeForTreeNode(node) as BaseObjectNode;
				if (baseNode != null && baseNode.Report != null && baseNode.Report.Status == ModelIntegrityStatus.Error)
				{
					ObjectKey key = baseNode.GetKey();
					if (!deletionCandidates.Contains(key))
					{
						deletionCandidates.Add(key);
					}
				}
			}
		}
		//===========================================================================
		#endregion ToolBarClickHandlers

		#region Options from file

		/// <summary>
		/// Sets a string that matches the one in MS file for
		/// Image Name.  Returns an image ID representing the
		/// image,  If the image has not been loaded it loads it.
		/// </summary>
		public int GetImageID(string imageName)
		{
			int image = IMAGE_ID_BLANK;
			if (imageName.Length > 0)
			{
				image = treeviewImageList.Images.IndexOfKey(imageName);
				if (image < 0) // Need to load Image
				{
					Size iconSize = new Size(16, 16);
					Icon icon = Bentley.UI.NamedImageManager.Instance.GetIconBySize(imageName, iconSize);
					if (icon != null)
					{
						treeviewImageList.Images.Add(imageName, icon);
						image = treeviewImageList.Images.IndexOfKey(imageName);
					}
					else
					{
						image = IMAGE_ID_BLANK;
					}
				}
			}
			return image;
		}

		public void LoadSettings()
		{
			splitContainer.SplitterDistance = Convert.ToInt32(m_formSettings.GetStringFromSettings("splitContainer.SplitterDistance", "100"));
		}

		public void SaveSettings()
		{
			bool horizontal = splitContainer.Orientation == Orientation.Horizontal;
			m_formSettings.AddStringToSettings("splitContainer.SplitterDistance", splitContainer.SplitterDistance.ToString());
			m_formSettings.AddStringToSettings("splitContainer.Panel2Collapsed", splitContainer.Panel2Collapsed.ToString());
			m_formSettings.AddStringToSettings("splitContainer.Horizontal", horizontal.ToString());
			m_formSettings.AddStringToSettings("ecButton.Checked", ecButton.Checked.ToString());
			m_formSettings.AddStringToSettings("presentationButton.Checked", presentationButton.Checked.ToString());
			m_formSettings.AddStringToSettings("dumpButton.Checked", dumpButton.Checked.ToString());
			m_formSettings.AddStringToSettings("objectKeyButton.Checked", objectKeyButton.Checked.ToString());
			m_formSettings.AddStringToSettings("imagesButton.Checked", imagesButton.Checked.ToString());
			m_formSettings.AddStringToSettings("zoomButton.Checked", zoomButton.Checked.ToString());
			m_formSettings.AddStringToSettings("objectCheckingButton.Checked", objectCheckingButton.Checked.ToString());
			m_formSettings.AddStringToSettings("SaveFolder", m_saveFolder);

			m_formSettings.SaveSettings();
		}
		#endregion

		/// <summary>
		/// Repaint the tree view and preserve the expansion state
		/// </summary>
		private void UpdateTree()
		{
			// Remember which nodes were expanded
			List<string> expandedNodes = new List<string>();
			if (treeview.Nodes != null && treeview.Nodes.Count >= 1)
			{
				TreeNode root = treeview.Nodes[0];
				foreach (TreeNode node in root.Nodes)
				{
					if (node.IsExpanded)
					{
						expandedNodes.Add(node.Text);
					}
				}
			}

			Cursor.Current = Cursors.WaitCursor;
			treeview.Nodes.Clear();

			treeview.Nodes.Add(new NCTreeNode(new RootNode(this, m_objectSpace)));
			treeview.Nodes[0].Expand();

			// now expand any nodes
			if (treeview.Nodes != null && treeview.Nodes.Count >= 1)
			{
				TreeNode root = treeview.Nodes[0];
				foreach (TreeNode node in root.Nodes)
				{
					NCTreeNode ncNode = node as NCTreeNode;

					// we don't want to use the control's default forecolor when pen count changes
					node.ForeColor = ncNode.NavNode.GetForegroundColor();

					if (expandedNodes.Contains(node.Text))
					{
						node.Expand();
					}
				}
			}

			m_searchResults.Clear();

			Cursor.Current = Cursors.Default;
		}

		#region Optimization for PropertyGrid:

		private static ECClass s_syncIdClass;
		/// <summary>
		/// ECClass used to display SyncId under MicroStation supporting primaries.
		/// </summary>
		private ECClass GetSyncIdClass()
		{
			if (null == s_syncIdClass)
			{
				s_syncIdClass = new ECClass("Sync_ID_PP");
				ECProperty prop = new ECProperty("SyncId", Bentley.ECObjects.ECObjects.StringType);
				prop.IsReadOnly = true;
				ECPropertyPane.SetCategory(prop, ECPropertyPane.CreateCategory("SyncId", "SyncId", "SyncId", 0));
				s_syncIdClass.Add(prop);
			}
			return s_syncIdClass;
		}

		// Look to see if this object is a ISyncId
		private ECInstanceList GetPropertiesForPropertyPane(ObjectKey ecKey, bool includeMSPerties)
		{
			ECInstanceList ecdInstances = ObjectHandlerManager.Instance.GetPropertiesForPropertyPane(ecKey, includeMSPerties);

			ISyncId syncableId = m_objectSpace.GetObject(ecKey) as ISyncId;
			if (null != syncableId)
			{
				ECInstance instance = GetSyncIdClass().CreateInstance();
				instance["SyncId"].NativeValue = syncableId.SyncId.ToString();
				ecdInstances.Add(instance);
			}
			return ecdInstances;
		}

		#endregion Optimization for PropertyGrid

		/// <summary>
		/// Looks to see what is highlighted and shows the associated ECInstance in the AdvancedPropertyGrid
		/// </summary>
		private void UpdateInformationPane()
		{
			bool showPropertyPan = false;

			if (!splitContainer.Panel2Collapsed)
			{
				SelectedTreeNodeCollection nodes = treeview.SelectedNodes;
				ECInstanceList propPanlist = null;
				if (ShowDumpData) dumpTextBox.Text = "";

				if (nodes != null && nodes.Count == 1)
				{
					NCTreeNode ncNode = nodes[0] as NCTreeNode;       // if there are multiple nodes don't show data because too slow
					if (ncNode != null)
					{
						NavigationNode navNode = ncNode.NavNode;
						if (navNode != null)
						{
							ObjectKey key = navNode.GetKey();

							if (key != null)
							{
								if (ShowPresentationData)
								{
									propPanlist = GetPropertiesForPropertyPane(key, false);
									if (propPanlist != null)
									{
										m_propertyPan.ShowECInstances(propPanlist);
										showPropertyPan = true;
									}
								}
								else if (ShowECData)
								{
									ECInstance instance = m_objectSpace.GetHWInstance(key);          // does recalc of derived properties
									if (instance != null)
									{
										m_propertyPan.ShowECInstance(instance);
										showPropertyPan = true;
									}
								}
								else // Dump
								{
									dumpTextBox.Text = "";
									StringBuilder sb = new StringBuilder();
									StringWriter writer = new StringWriter(sb);
                                    object findObject = m_objectSpace.GetObject(key);

                                    if (ShowObjectChecking)
									{
                                        if (findObject != null)
										{
                                            ModelIntegrityReport report = m_objectSpace.GetInstanceReport(findObject);
                                            if (report != null)
											{
												report.Dump(writer);

												dumpTextBox.Text = "Model Integrity : " + sb.ToString() + Environment.NewLine + Environment.NewLine;
											}
										}

										// Show any relationship error
										RelationShipNode relationshipNode = navNode as RelationShipNode;
										if (relationshipNode != null && !string.IsNullOrEmpty(relationshipNode.ErrorMessage))
										{
											dumpTextBox.Text += "Relationship error: " + relationshipNode.ErrorMessage;
										}
									}

                                    ECInstance iecInstance = m_objectSpace.GetHWInstance(key);
									RelationshipToObjectNode relatedObjectNode = navNode as RelationshipToObjectNode;

									if (relatedObjectNode != null && !string.IsNullOrEmpty(relatedObjectNode.RelationshipPropertyString))
									{
										dumpTextBox.Text += Environment.NewLine + "================================================";
										dumpTextBox.Text += Environment.NewLine + "PropertyString : ";
										dumpTextBox.Text += Environment.NewLine + relatedObjectNode.RelationshipPropertyString;
										dumpTextBox.Text += Environment.NewLine + "================================================";
										dumpTextBox.Text += Environment.NewLine + Environment.NewLine;
									}

									if (iecInstance != null)
									{
										sb.Clear();
										iecInstance.Dump(writer, "");
										dumpTextBox.Text += sb.ToString();
										dumpTextBox.Text += Environment.NewLine;
									}

                                    IDumpable dumpable = findObject as IDumpable;
									if (dumpable != null)
									{
										sb.Clear();
										dumpable.Dump(writer);
                                        string s = sb.ToString();
										dumpTextBox.Text += s;
										dumpTextBox.Text += Environment.NewLine;
									}

                                    ISyncId syncable = findObject as ISyncId;
									if (syncable != null)
									{
										dumpTextBox.Text += Environment.NewLine + "================================================";
										dumpTextBox.Text += Environment.NewLine + " SyncId : " + syncable.SyncId.ToString();
										dumpTextBox.Text += Environment.NewLine + "================================================";
									}

                                    OSElement element;
                                    if (m_objectSpace.TryGetExtendedData(findObject, out element))
                                    {
                                        OSMSElementType eleType = element.ElementType;
                                        dumpTextBox.Text += Environment.NewLine + Environment.NewLine + "Element Type: " + eleType.ToString();

                                        DisplayableElement displayElement = element as DisplayableElement;
                                        if (displayElement != null)
                                        {
                                            Bentley.GeometryNET.DRange3d range;
                                            displayElement.CalcElementRange(out range);
                                            dumpTextBox.Text += Environment.NewLine + "Low:  " + range.Low.X.ToString() + ", " + range.Low.Y.ToString() + ", " + range.Low.Z.ToString();
                                            dumpTextBox.Text += Environment.NewLine + "High: " + range.High.X.ToString() + ", " + range.High.Y.ToString() + ", " + range.High.Z.ToString();
                                        }
                                    }
								}
							}
							else		// Dump - the node has no object key so dump the objects of its classes
							{
								Cursor.Current = Cursors.WaitCursor;
								if (ShowDumpData)
								{
									StringBuilder sb = new StringBuilder();
									if (nodes[0].Name == s_rootNodeName)
									{
										foreach (TreeNode child in nodes[0].Nodes)
										{
											NCTreeNode ncChild = child as NCTreeNode;
											if (ncChild != null)
											{
                                                ShowDumpDataFromClass(ncChild, ref sb);
											}
										}
									}
									else
									{
										ShowDumpDataFromClass(ncNode, ref sb);
									}
									dumpTextBox.Text = sb.ToString();
								}
								Cursor.Current = Cursors.Default;
							}
						}
					}
				}

				if (m_propertyPan.Visible != showPropertyPan)
				{
					m_propertyPan.Visible = showPropertyPan;
				}
			}
		}


        private void ShowDumpDataFromClass(NCTreeNode ncNode, ref StringBuilder dumpText)
		{
			ClassNode classNode = ncNode.NavNode as ClassNode;
			if (classNode != null)
			{
				Type classType = m_objectSpace.GetCLRType(classNode.ECClass);

                foreach (object mySEEmsElement in m_objectSpace.GetObjectSet(classType))
				{
					ObjectKey key = m_objectSpace.GetObjectKey(mySEEmsElement);

					if (key != null)
					{
						ECInstance instance = m_objectSpace.GetHWInstance(key);          // does recalc of derived properties
						if (instance != null)
						{
							StringBuilder sb = new StringBuilder();
							StringWriter writer = new StringWriter(sb);
							instance.Dump(writer, "");

							dumpText.Append(sb.ToString());
							dumpText.Append("\r\n");
						}
					}
				}
			}
		}

		private void SelectNodeGeometry(SelectedTreeNodeCollection nodes)
		{
			//hilite the object in the view
			if (nodes != null && nodes.Count == 1)
			{
				NCTreeNode ncNode = nodes[0] as NCTreeNode;       // if there are multiple nodes don't show data because too slow
				if (ncNode != null)
				{
					BaseObjectNode baseNode = ncNode.NavNode as BaseObjectNode;
					if (baseNode != null)
					{
						IViewManager manager = ServiceManager.Instance.GetService<IViewManager>();
						if (manager != null)
						{
							IViewport view = manager.ActiveViewport;
							object element = m_objectSpace.GetObject(baseNode.NodeObjectKey);
							if (view != null && element != null)
							{
								ObjectHandlerManager.Instance.FitViewToObject(view, element);
							}
						}

                        m_agenda.Insert(baseNode.NodeObjectKey);
                        m_agenda.Hilite();
					}
				}
			}
		}

		#region Toolbar

		/// <summary>
		/// Sets the image associated with the button according to the current state.
		/// The buttons are usually toggle buttons and the image instructs the user what will happen if the
		/// button is pressed.
		/// </summary>
		private void SetToolbarButton(int button)
		{
			switch (button)
			{
				case TOOLBAR_REFRESH:
					refreshButton.Image = Resources.Refresh;
					break;
				case TOOLBAR_VIEW:
					if (splitContainer.Panel2Collapsed)
					{
						viewButton.Image = Resources.JustTree;
						ecButton.Enabled = false;
						presentationButton.Enabled = false;
						dumpButton.Enabled = false;
					}
					else if (splitContainer.Orientation == Orientation.Vertical)
					{
						viewButton.Image = Resources.Horizontal;

						ecButton.Enabled = true;
						presentationButton.Enabled = true;
						dumpButton.Enabled = true;
					}
					else
					{
						viewButton.Image = Resources.Vertical;

						ecButton.Enabled = true;
						presentationButton.Enabled = true;
						dumpButton.Enabled = true;
					}
					break;
				case TOOLBAR_EC:
					ecButton.Image = Resources.EC;
					break;
				case TOOLBAR_PRESENTATION:
					presentationButton.Image = Resources.Presentation;
					break;
				case TOOLBAR_DUMP:
					dumpButton.Image = Resources.Dump;
					break;
				case TOOLBAR_OBJECTKEY:
					if (ShowObjectKey)
					{
						objectKeyButton.Image = Resources.HideKey;
						objectKeyButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("HideObjectKey");
					}
					else
					{
						objectKeyButton.Image = Resources.ShowKey;
						objectKeyButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("ShowObjectKey");
					}
					break;
				case TOOLBAR_IMAGES:
					if (ShowTreeImages)
					{
						imagesButton.Image = Resources.HideImages;
						treeview.ImageList = treeviewImageList;
						imagesButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("HideTreeImages");
					}
					else
					{
						imagesButton.Image = Resources.ShowImages;
						treeview.ImageList = null;
						imagesButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("ShowTreeImages");
					}
					break;
				case TOOLBAR_ZOOM:
					if (ZoomToGeometry)
					{
						zoomButton.Image = Resources.ZoomOff;
						zoomButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("StopZoomToGeometry");
					}
					else
					{
						zoomButton.Image = Resources.ZoomOn;
						zoomButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("ZoomToGeometry");
					}
					break;
				case TOOLBAR_SELECTTREE:
					selectNodeButton.Image = Resources.SelectTree;
					break;
				case TOOLBAR_SELECTGEOMETRY:
					selectGeometryButton.Image = Resources.SelectGeometry;
					break;
				case TOOLBAR_SAVE:
					saveButton.Image = Resources.Save;
					break;
				case TOOLBAR_DELETE:
					deleteButton.Image = Resources.Delete;
					break;
				case TOOLBAR_FIND:
					findButton.Image = Resources.Find;
					break;
				case TOOLBAR_OBJECTCHECKING:
					if (ShowObjectChecking)
					{
						objectCheckingButton.Image = Resources.HideChecking;
						objectCheckingButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("HideObjectChecking");
					}
					else
					{
						objectCheckingButton.Image = Resources.ShowChecking;
						objectCheckingButton.ToolTipText = StringLocalizer.Instance.GetLocalizedString("ShowObjectChecking");
					}
					break;
				case TOOLBAR_REPAIRRELATIONSHIPS:
					objectRepairRalationshipsButton.Image = Resources.RepairRelationships;
					break;
                case TOOLBAR_REPAIRBYTREE:
                    objectRepairByTreeButton.Image = Resources.RepairByTree;
                    break;
            }
		}
		#endregion

		#region Delete

		private void DeleteSelected()
		{
			SelectedTreeNodeCollection nodes = treeview.SelectedNodes;

			if (nodes != null && nodes.Count == 1)
			{
				NCTreeNode ncNode = nodes[0] as NCTreeNode;       
				NavigationNode navNode = ncNode.NavNode;
				ObjectKey key = navNode.GetKey();
				string displayName = navNode.GetDisplayName();

				if (MessageBox.Show(StringLocalizer.Instance.GetLocalizedString("ConfirmDelete") + displayName, StringLocalizer.Instance.GetLocalizedString("ConfirmDeleteTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
				    object element = m_objectSpace.GetObject(key);

                    if (element != null)
					{
                        m_objectSpace.MarkForDeletion(element);
                        try
                        {
                            m_objectSpace.PersistChanges(element);
                        }
                        catch
                        {
                        }
					}
				}
				UpdateTree();
			}
		}
		#endregion

		#region Search

		private void RepairAll()
		{
			m_objectSpace.RepairAll();
		}

		private class TreeSorter : System.Collections.IComparer
		{
			public int Compare(object x, object y)
			{
				TreeNode tx = x as TreeNode;
				TreeNode ty = y as TreeNode;

				return String.Compare(tx.Text, ty.Text);
			}
		}

		private class SearchResults
		{
			private string m_className = "";
			private string m_objectKey = "";

			internal SearchResults(string className, string objectKey)
			{
				m_className = className;
				m_objectKey = objectKey;
			}

			internal string ECClass
			{
				get { return m_className; }
			}

			internal string ObjectKey
			{
				get { return m_objectKey; }
			}
		}

		List<SearchResults> m_searchResults = new List<SearchResults>();
		int m_searchIndex = -1;

		private void LocateSearchResults()
		{
			string searchLower = searchTextBox.Text.ToLower();

			if (searchLower.Length > 0)
			{
				m_searchResults.Clear();
				m_searchIndex = -1;

				// Query for ECClasses
				// Query for All objects in Model for those matching ObjectKey
				foreach (TreeNode node in treeview.Nodes[0].Nodes)
				{
					NCTreeNode ncNode = node as NCTreeNode;
					if (ncNode != null)
					{
						ClassNode classNode = ncNode.NavNode as ClassNode;
						if (classNode != null)
						{
							Type classType = m_objectSpace.GetCLRType(classNode.ECClass);
							string className = classNode.GetName();
							if (className.ToLower().Contains(searchLower))
							{
								m_searchResults.Add(new SearchResults(className, ""));
							}

							ObjectTypeFilter typeFilter = new ObjectTypeFilter();
							typeFilter.AddType(classType);

                            ModelScanningCriteria scanningCriteria = new ModelScanningCriteria();
                            scanningCriteria.SetScanAllModels();
                            ObjectSet set = m_objectSpace.GetObjectSet(scanningCriteria, typeFilter);
                            foreach (object mySEEmsElement in set)
							{
								ObjectKey key = m_objectSpace.GetObjectKey(mySEEmsElement);

								string objectClassName = m_objectSpace.GetECClass(mySEEmsElement.GetType()).Name;

								if (objectClassName.ToLower().Contains(searchLower) || key.ToString().ToLower().Contains(searchLower))
								{
									m_searchResults.Add(new SearchResults(classNode.GetName(), key.ToString()));
								}
							}
						}
					}
				}
			}

			if (m_searchResults.Count > 0)
			{
				LocateNextSearchResult();
			}
		}

		private void LocateNextSearchResult()
		{
			if (m_searchResults.Count > 0)
			{
				NCTreeNode root = treeview.Nodes[0] as NCTreeNode;       // root node
				NCTreeNode foundNode = null;

				m_searchIndex++;
				treeview.SelectedNodes.Clear();			// Clear the selection

				if (m_searchIndex >= m_searchResults.Count)
				{
					m_searchIndex = 0;
				}

				// Find the class
				foreach (NCTreeNode node in root.Nodes)
				{
					if (node.Text.Equals(m_searchResults[m_searchIndex].ECClass, StringComparison.CurrentCulture))
					{
						foundNode = node;
						break;
					}
				}

				if (foundNode != null)
				{
					if (m_searchResults[m_searchIndex].ObjectKey.Length > 0)
					{
						// Need to expand the node to find the element
						if (!foundNode.IsExpanded)
						{
							foundNode.Expand();
						}

						NCTreeNode objectNode = null;
						foreach (NCTreeNode node in foundNode.Nodes)
						{
							BaseObjectNode baseNode = node.NavNode as BaseObjectNode;
							if (baseNode != null && baseNode.NodeObjectKey.ToString().Equals(m_searchResults[m_searchIndex].ObjectKey))
							{
								objectNode = node;
								break;
							}
						}
						if (objectNode != null)
						{
							treeview.SelectedNodes.Add(objectNode);      // zooms
						}
					}
					else
					{
						treeview.SelectedNodes.Add(foundNode);
					}
				}
			}
		}
		#endregion
	}
}
