namespace Bentley.RalmeNo.UI.Controls
    {
    partial class ECGridPropertyEditor
        {
        private System.ComponentModel.IContainer components;

        #region Component Designer generated code

        private void InitializeComponent ()
            {
            this.components = new System.ComponentModel.Container ();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager (typeof (ECGridPropertyEditor));
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip (this.components);
            this.newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem ();
            this.deleteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem ();
            this.contextMenuCopyItem = new System.Windows.Forms.ToolStripMenuItem ();
            this.contextMenuPasteItem = new System.Windows.Forms.ToolStripMenuItem ();
            this.contextMenuDelete = new System.Windows.Forms.ToolStripMenuItem ();
            this.panelControl = new System.Windows.Forms.Panel ();
            this.panelGrid = new System.Windows.Forms.Panel ();
            this.labelNoItems = new System.Windows.Forms.Label ();
            this.toolStripButtons = new System.Windows.Forms.ToolStrip ();
            this.toolStripButtonNew = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonDelete = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonCopy = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonPaste = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonInteractiveSelection = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonInstantUpdates = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonActivateDeactivateRule = new System.Windows.Forms.ToolStripButton ();
            this.toolStripButtonShowHideProperties = new System.Windows.Forms.ToolStripButton ();
            this.splitterGridProperties = new System.Windows.Forms.Splitter ();
            this.panelPropertyPane = new System.Windows.Forms.Panel ();
            this.lblNoProperties = new System.Windows.Forms.Label ();
            this.contextMenuStrip1.SuspendLayout ();
            this.panelControl.SuspendLayout ();
            this.panelGrid.SuspendLayout ();
            this.toolStripButtons.SuspendLayout ();
            this.panelPropertyPane.SuspendLayout ();
            this.SuspendLayout ();
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange (new System.Windows.Forms.ToolStripItem[] {
            this.newToolStripMenuItem,
            this.deleteToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            resources.ApplyResources (this.contextMenuStrip1, "contextMenuStrip1");
            // 
            // newToolStripMenuItem
            // 
            this.newToolStripMenuItem.Name = "newToolStripMenuItem";
            resources.ApplyResources (this.newToolStripMenuItem, "newToolStripMenuItem");
            // 
            // deleteToolStripMenuItem
            // 
            this.deleteToolStripMenuItem.Name = "deleteToolStripMenuItem";
            resources.ApplyResources (this.deleteToolStripMenuItem, "deleteToolStripMenuItem");
            // 
            // contextMenuCopyItem
            // 
            this.contextMenuCopyItem.Name = "contextMenuCopyItem";
            resources.ApplyResources (this.contextMenuCopyItem, "contextMenuCopyItem");
            this.contextMenuCopyItem.Click += new System.EventHandler (this.contextMenuCopyItem_Click);
            // 
            // contextMenuPasteItem
            // 
            this.contextMenuPasteItem.Name = "contextMenuPasteItem";
            resources.ApplyResources (this.contextMenuPasteItem, "contextMenuPasteItem");
            this.contextMenuPasteItem.Click += new System.EventHandler (this.contextMenuPasteItem_Click);
            // 
            // contextMenuDelete
            // 
            this.contextMenuDelete.Name = "contextMenuDelete";
            resources.ApplyResources (this.contextMenuDelete, "contextMenuDelete");
            this.contextMenuDelete.Click += new System.EventHandler (this.contextMenuDelete_Click);
            // 
            // panelControl
            // 
            this.panelControl.Controls.Add (this.panelGrid);
            this.panelControl.Controls.Add (this.toolStripButtons);
            resources.ApplyResources (this.panelControl, "panelControl");
            this.panelControl.Name = "panelControl";
            // 
            // panelGrid
            // 
            this.panelGrid.Controls.Add (this.labelNoItems);
            resources.ApplyResources (this.panelGrid, "panelGrid");
            this.panelGrid.Name = "panelGrid";
            // 
            // labelNoItems
            // 
            resources.ApplyResources (this.labelNoItems, "labelNoItems");
            this.labelNoItems.ForeColor = System.Drawing.Color.Red;
            this.labelNoItems.Name = "labelNoItems";
            // 
            // toolStripButtons
            // 
            this.toolStripButtons.Items.AddRange (new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonNew,
            this.toolStripButtonDelete,
            this.toolStripButtonCopy,
            this.toolStripButtonPaste,
            this.toolStripButtonInteractiveSelection,
            this.toolStripButtonInstantUpdates,
            this.toolStripButtonActivateDeactivateRule,
            this.toolStripButtonShowHideProperties});
            resources.ApplyResources (this.toolStripButtons, "toolStripButtons");
            this.toolStripButtons.Name = "toolStripButtons";
            // 
            // toolStripButtonNew
            // 
            this.toolStripButtonNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonNew, "toolStripButtonNew");
            this.toolStripButtonNew.Name = "toolStripButtonNew";
            this.toolStripButtonNew.Click += new System.EventHandler (this.toolStripButtonNew_Click);
            // 
            // toolStripButtonDelete
            // 
            this.toolStripButtonDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonDelete, "toolStripButtonDelete");
            this.toolStripButtonDelete.Name = "toolStripButtonDelete";
            this.toolStripButtonDelete.Click += new System.EventHandler (this.toolStripButtonDelete_Click);
            // 
            // toolStripButtonCopy
            // 
            this.toolStripButtonCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonCopy, "toolStripButtonCopy");
            this.toolStripButtonCopy.Name = "toolStripButtonCopy";
            this.toolStripButtonCopy.Click += new System.EventHandler (this.toolStripButtonCopy_Click);
            // 
            // toolStripButtonPaste
            // 
            this.toolStripButtonPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonPaste, "toolStripButtonPaste");
            this.toolStripButtonPaste.Name = "toolStripButtonPaste";
            this.toolStripButtonPaste.Click += new System.EventHandler (this.toolStripButtonPaste_Click);
            // 
            // toolStripButtonInteractiveSelection
            // 
            this.toolStripButtonInteractiveSelection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonInteractiveSelection, "toolStripButtonInteractiveSelection");
            this.toolStripButtonInteractiveSelection.Name = "toolStripButtonInteractiveSelection";
            this.toolStripButtonInteractiveSelection.Click += new System.EventHandler (this.toolStripButtonInteractiveSelection_Click);
            // 
            // toolStripButtonInstantUpdates
            // 
            this.toolStripButtonInstantUpdates.Checked = true;
            this.toolStripButtonInstantUpdates.CheckOnClick = true;
            this.toolStripButtonInstantUpdates.CheckState = System.Windows.Forms.CheckState.Checked;
            this.toolStripButtonInstantUpdates.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonInstantUpdates, "toolStripButtonInstantUpdates");
            this.toolStripButtonInstantUpdates.Name = "toolStripButtonInstantUpdates";
            this.toolStripButtonInstantUpdates.Click += new System.EventHandler (this.toolStripButtonInstantUpdates_Click);
            // 
            // toolStripButtonActivateDeactivateRule
            // 
            this.toolStripButtonActivateDeactivateRule.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonActivateDeactivateRule, "toolStripButtonActivateDeactivateRule");
            this.toolStripButtonActivateDeactivateRule.Name = "toolStripButtonActivateDeactivateRule";
            this.toolStripButtonActivateDeactivateRule.Click += new System.EventHandler (this.toolStripButtonActivateDeactivateRule_Click);
            // 
            // toolStripButtonShowHideProperties
            // 
            this.toolStripButtonShowHideProperties.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources (this.toolStripButtonShowHideProperties, "toolStripButtonShowHideProperties");
            this.toolStripButtonShowHideProperties.Name = "toolStripButtonShowHideProperties";
            this.toolStripButtonShowHideProperties.Click += new System.EventHandler (this.toolStripButtonShowHideProperties_Click);
            // 
            // splitterGridProperties
            // 
            resources.ApplyResources (this.splitterGridProperties, "splitterGridProperties");
            this.splitterGridProperties.Name = "splitterGridProperties";
            this.splitterGridProperties.TabStop = false;
            // 
            // panelPropertyPane
            // 
            this.panelPropertyPane.Controls.Add (this.lblNoProperties);
            resources.ApplyResources (this.panelPropertyPane, "panelPropertyPane");
            this.panelPropertyPane.Name = "panelPropertyPane";
            // 
            // lblNoProperties
            // 
            resources.ApplyResources (this.lblNoProperties, "lblNoProperties");
            this.lblNoProperties.ForeColor = System.Drawing.Color.Red;
            this.lblNoProperties.Name = "lblNoProperties";
            // 
            // ECGridPropertyEditor
            // 
            resources.ApplyResources (this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add (this.panelPropertyPane);
            this.Controls.Add (this.splitterGridProperties);
            this.Controls.Add (this.panelControl);
            this.Name = "ECGridPropertyEditor";
            this.contextMenuStrip1.ResumeLayout (false);
            this.panelControl.ResumeLayout (false);
            this.panelControl.PerformLayout ();
            this.panelGrid.ResumeLayout (false);
            this.toolStripButtons.ResumeLayout (false);
            this.toolStripButtons.PerformLayout ();
            this.panelPropertyPane.ResumeLayout (false);
            this.ResumeLayout (false);
            }

        #endregion

        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem newToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem contextMenuCopyItem;
        private System.Windows.Forms.ToolStripMenuItem contextMenuPasteItem;
        private System.Windows.Forms.ToolStripMenuItem contextMenuDelete;
        private System.Windows.Forms.Panel panelControl;
        private System.Windows.Forms.ToolStrip toolStripButtons;
        private System.Windows.Forms.ToolStripButton toolStripButtonNew;
        private System.Windows.Forms.ToolStripButton toolStripButtonDelete;
        private System.Windows.Forms.ToolStripButton toolStripButtonCopy;
        private System.Windows.Forms.ToolStripButton toolStripButtonPaste;
        private System.Windows.Forms.Splitter splitterGridProperties;
        private System.Windows.Forms.Panel panelPropertyPane;
        private System.Windows.Forms.ToolStripButton toolStripButtonShowHideProperties;
        private System.Windows.Forms.Panel panelGrid;
        private System.Windows.Forms.ToolStripButton toolStripButtonInteractiveSelection;
        private System.Windows.Forms.ToolStripButton toolStripButtonInstantUpdates;
        private System.Windows.Forms.Label labelNoItems;
        private System.Windows.Forms.Label lblNoProperties;
        private System.Windows.Forms.ToolStripButton toolStripButtonActivateDeactivateRule;
        }
    }
