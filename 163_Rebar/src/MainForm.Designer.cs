namespace Rebar
{
    partial class MainForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.TVunits = new System.Windows.Forms.TreeView();
            this.lblG = new System.Windows.Forms.Label();
            this.lblA = new System.Windows.Forms.Label();
            this.pictureboxG = new System.Windows.Forms.PictureBox();
            this.pictureboxA = new System.Windows.Forms.PictureBox();
            this.lblBarType = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.clearToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.unitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.createUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.addSubUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.reportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.compatibleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.importToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pelteLinBoxCulvertToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.legacyRebarFilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cutSelectedRowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.copySelectedRowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pasteCutRowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pasteCopiedRowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteSelectedRowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip3 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.addUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip2 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.addSubUnitToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.renameUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.contextMenuStrip4 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.renameSubUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.moveSubUnitLocationUpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.moveSubUnitLocationDownToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteSubUnitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.DGVCards = new System.Windows.Forms.DataGridView();
            this.BarSize = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.Designation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.NoBars = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.BarType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.VariedSets = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.A = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.G = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.B = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.BMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.C = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.D = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.E = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.EMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.F = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.FMax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.H = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.J = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.K = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.N = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.O = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CardStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureboxG)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureboxA)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.menuStrip1.SuspendLayout();
            this.contextMenuStrip3.SuspendLayout();
            this.contextMenuStrip2.SuspendLayout();
            this.contextMenuStrip4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DGVCards)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Cursor = System.Windows.Forms.Cursors.VSplit;
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.TVunits);
            this.splitContainer1.Panel1.Controls.Add(this.lblG);
            this.splitContainer1.Panel1.Controls.Add(this.lblA);
            this.splitContainer1.Panel1.Controls.Add(this.pictureboxG);
            this.splitContainer1.Panel1.Controls.Add(this.pictureboxA);
            this.splitContainer1.Panel1.Controls.Add(this.lblBarType);
            this.splitContainer1.Panel1.Controls.Add(this.label1);
            this.splitContainer1.Panel1.Controls.Add(this.pictureBox1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.menuStrip1);
            this.splitContainer1.Panel2.Controls.Add(this.DGVCards);
            this.splitContainer1.Size = new System.Drawing.Size(1897, 772);
            this.splitContainer1.SplitterDistance = 632;
            this.splitContainer1.SplitterWidth = 6;
            this.splitContainer1.TabIndex = 0;
            // 
            // TVunits
            // 
            this.TVunits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TVunits.Location = new System.Drawing.Point(0, 0);
            this.TVunits.Name = "TVunits";
            this.TVunits.ShowNodeToolTips = true;
            this.TVunits.Size = new System.Drawing.Size(632, 772);
            this.TVunits.TabIndex = 7;
            this.TVunits.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.TVunits_AfterSelect);
            this.TVunits.DrawNode += new System.Windows.Forms.DrawTreeNodeEventHandler(this.TVunits_DrawNode);
            this.TVunits.MouseEnter += new System.EventHandler(this.TVunits_MouseEnter);
            this.TVunits.MouseLeave += new System.EventHandler(this.TVunits_MouseLeave);
            this.TVunits.AllowDrop = true;
            this.TVunits.DragDrop += new System.Windows.Forms.DragEventHandler(this.TVunits_DragDrop);
            this.TVunits.DragEnter += new System.Windows.Forms.DragEventHandler(this.TVunits_DragEnter);
            this.TVunits.DragOver += new System.Windows.Forms.DragEventHandler(this.TVunits_DragOver);
            this.TVunits.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.TVunits_ItemDrag);
            this.TVunits.Enter += new System.EventHandler(this.TVunits_Enter);
            this.TVunits.Leave += new System.EventHandler(this.TVunits_Leave);
            this.TVunits.MouseDown += new System.Windows.Forms.MouseEventHandler(this.TVunits_MouseDown);
            // 
            // lblG
            // 
            this.lblG.AutoSize = true;
            this.lblG.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblG.Location = new System.Drawing.Point(912, 194);
            this.lblG.Name = "lblG";
            this.lblG.Size = new System.Drawing.Size(30, 25);
            this.lblG.TabIndex = 9;
            this.lblG.Text = "G";
            // 
            // lblA
            // 
            this.lblA.AutoSize = true;
            this.lblA.Font = new System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblA.Location = new System.Drawing.Point(711, 194);
            this.lblA.Name = "lblA";
            this.lblA.Size = new System.Drawing.Size(29, 25);
            this.lblA.TabIndex = 8;
            this.lblA.Text = "A";
            // 
            // pictureboxG
            // 
            this.pictureboxG.BackColor = System.Drawing.Color.LightSlateGray;
            this.pictureboxG.Location = new System.Drawing.Point(912, 237);
            this.pictureboxG.Name = "pictureboxG";
            this.pictureboxG.Size = new System.Drawing.Size(182, 144);
            this.pictureboxG.TabIndex = 8;
            this.pictureboxG.TabStop = false;
            // 
            // pictureboxA
            // 
            this.pictureboxA.BackColor = System.Drawing.Color.LightSlateGray;
            this.pictureboxA.Location = new System.Drawing.Point(711, 237);
            this.pictureboxA.Name = "pictureboxA";
            this.pictureboxA.Size = new System.Drawing.Size(182, 144);
            this.pictureboxA.TabIndex = 7;
            this.pictureboxA.TabStop = false;
            // 
            // lblBarType
            // 
            this.lblBarType.AutoSize = true;
            this.lblBarType.Font = new System.Drawing.Font("Microsoft Sans Serif", 36F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBarType.Location = new System.Drawing.Point(871, 171);
            this.lblBarType.Name = "lblBarType";
            this.lblBarType.Size = new System.Drawing.Size(71, 66);
            this.lblBarType.TabIndex = 6;
            this.lblBarType.Text = "1";
            this.lblBarType.Visible = false;
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 33F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(280, 171);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(269, 99);
            this.label1.TabIndex = 5;
            this.label1.Text = "REBAR";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // pictureBox1
            // 
            this.pictureBox1.BackColor = System.Drawing.Color.LightSlateGray;
            this.pictureBox1.Location = new System.Drawing.Point(689, 276);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(182, 144);
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // menuStrip1
            // 
            this.menuStrip1.BackColor = System.Drawing.Color.LightSlateGray;
            this.menuStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.unitToolStripMenuItem,
            this.reportToolStripMenuItem,
            this.importToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(119, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1135, 30);
            this.menuStrip1.TabIndex = 2;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.clearToolStripMenuItem,
            this.saveToolStripMenuItem,
            this.saveToolStripMenuItem1,
            this.loadToolStripMenuItem,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(54, 26);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // clearToolStripMenuItem
            // 
            this.clearToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.clearToolStripMenuItem.Name = "clearToolStripMenuItem";
            this.clearToolStripMenuItem.Size = new System.Drawing.Size(122, 28);
            this.clearToolStripMenuItem.Text = "Clear";
            this.clearToolStripMenuItem.Click += new System.EventHandler(this.clearToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Size = new System.Drawing.Size(122, 28);
            this.saveToolStripMenuItem.Text = "Save";
            this.saveToolStripMenuItem.Click += new System.EventHandler(this.saveToolStripMenuItem_Click);
            // 
            // loadToolStripMenuItem
            // 
            this.loadToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.loadToolStripMenuItem.Name = "loadToolStripMenuItem";
            this.loadToolStripMenuItem.Size = new System.Drawing.Size(122, 28);
            this.loadToolStripMenuItem.Text = "Open";
            this.loadToolStripMenuItem.Click += new System.EventHandler(this.loadToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem1
            // 
            this.saveToolStripMenuItem1.Enabled = false;
            this.saveToolStripMenuItem1.Name = "saveToolStripMenuItem1";
            this.saveToolStripMenuItem1.Size = new System.Drawing.Size(122, 28);
            this.saveToolStripMenuItem1.Text = "Save Current";
            this.saveToolStripMenuItem1.Click += new System.EventHandler(this.saveToolStripMenuItem1_Click);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(122, 28);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // unitToolStripMenuItem
            // 
            this.unitToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.unitToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.createUnitToolStripMenuItem,
            this.addSubUnitToolStripMenuItem});
            this.unitToolStripMenuItem.Name = "unitToolStripMenuItem";
            this.unitToolStripMenuItem.Size = new System.Drawing.Size(120, 26);
            this.unitToolStripMenuItem.Text = "Structure-Unit";
            this.unitToolStripMenuItem.MouseEnter += new System.EventHandler(this.unitToolStripMenuItem_MouseEnter);
            // 
            // createUnitToolStripMenuItem
            // 
            this.createUnitToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.createUnitToolStripMenuItem.Name = "createUnitToolStripMenuItem";
            this.createUnitToolStripMenuItem.Size = new System.Drawing.Size(264, 28);
            this.createUnitToolStripMenuItem.Text = "Create Structure";
            this.createUnitToolStripMenuItem.Click += new System.EventHandler(this.createUnitToolStripMenuItem_Click);
            // 
            // addSubUnitToolStripMenuItem
            // 
            this.addSubUnitToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.addSubUnitToolStripMenuItem.Name = "addSubUnitToolStripMenuItem";
            this.addSubUnitToolStripMenuItem.Size = new System.Drawing.Size(264, 28);
            this.addSubUnitToolStripMenuItem.Text = "Add Unit";
            this.addSubUnitToolStripMenuItem.Click += new System.EventHandler(this.addSubUnitToolStripMenuItem_Click);
            // 
            // reportToolStripMenuItem
            // 
            this.reportToolStripMenuItem.BackColor = System.Drawing.SystemColors.Window;
            this.reportToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.compatibleToolStripMenuItem,
            this.toolStripMenuItem2});
            this.reportToolStripMenuItem.Name = "reportToolStripMenuItem";
            this.reportToolStripMenuItem.Size = new System.Drawing.Size(75, 26);
            this.reportToolStripMenuItem.Text = "Report";
            // 
            // compatibleToolStripMenuItem
            // 
            this.compatibleToolStripMenuItem.Name = "compatibleToolStripMenuItem";
            this.compatibleToolStripMenuItem.Size = new System.Drawing.Size(243, 28);
            this.compatibleToolStripMenuItem.Text = "Compatible";
            this.compatibleToolStripMenuItem.Click += new System.EventHandler(this.compatibleToolStripMenuItem_Click);
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(243, 28);
            this.toolStripMenuItem2.Text = "XLSX";
            this.toolStripMenuItem2.Click += new System.EventHandler(this.toolStripMenuItem2_Click);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cutSelectedRowsToolStripMenuItem,
            this.copySelectedRowsToolStripMenuItem,
            this.pasteCutRowsToolStripMenuItem,
            this.pasteCopiedRowsToolStripMenuItem,
            this.deleteSelectedRowsToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.cutSelectedRowsToolStripMenuItem.Name = "cutSelectedRowsToolStripMenuItem";
            this.cutSelectedRowsToolStripMenuItem.Text = "Cut Selected Rows";
            this.cutSelectedRowsToolStripMenuItem.Click += new System.EventHandler(this.cutSelectedRowsToolStripMenuItem_Click);
            this.copySelectedRowsToolStripMenuItem.Name = "copySelectedRowsToolStripMenuItem";
            this.copySelectedRowsToolStripMenuItem.Text = "Copy Selected Rows";
            this.copySelectedRowsToolStripMenuItem.Click += new System.EventHandler(this.copySelectedRowsToolStripMenuItem_Click);
            this.pasteCutRowsToolStripMenuItem.Name = "pasteCutRowsToolStripMenuItem";
            this.pasteCutRowsToolStripMenuItem.Text = "Paste Cut Rows";
            this.pasteCutRowsToolStripMenuItem.Visible = false;
            this.pasteCutRowsToolStripMenuItem.Click += new System.EventHandler(this.pasteCutRowsToolStripMenuItem_Click);
            this.pasteCopiedRowsToolStripMenuItem.Name = "pasteCopiedRowsToolStripMenuItem";
            this.pasteCopiedRowsToolStripMenuItem.Text = "Paste Copied Rows";
            this.pasteCopiedRowsToolStripMenuItem.Visible = false;
            this.pasteCopiedRowsToolStripMenuItem.Click += new System.EventHandler(this.pasteCopiedRowsToolStripMenuItem_Click);
            this.deleteSelectedRowsToolStripMenuItem.Name = "deleteSelectedRowsToolStripMenuItem";
            this.deleteSelectedRowsToolStripMenuItem.Text = "Delete Selected Rows";
            this.deleteSelectedRowsToolStripMenuItem.Click += new System.EventHandler(this.deleteSelectedRowsToolStripMenuItem_Click);
            // 
            // importToolStripMenuItem
            // 
            this.importToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pelteLinBoxCulvertToolStripMenuItem,
            this.legacyRebarFilesToolStripMenuItem});
            this.importToolStripMenuItem.Name = "importToolStripMenuItem";
            this.importToolStripMenuItem.Size = new System.Drawing.Size(75, 26);
            this.importToolStripMenuItem.Text = "Import";
            // 
            // pelteLinBoxCulvertToolStripMenuItem
            // 
            this.pelteLinBoxCulvertToolStripMenuItem.Name = "pelteLinBoxCulvertToolStripMenuItem";
            this.pelteLinBoxCulvertToolStripMenuItem.Size = new System.Drawing.Size(247, 28);
            this.pelteLinBoxCulvertToolStripMenuItem.Text = "PELTELIN Box Culvert";
            this.pelteLinBoxCulvertToolStripMenuItem.Click += new System.EventHandler(this.pelteLinBoxCulvertToolStripMenuItem_Click);
            // 
            // legacyRebarFilesToolStripMenuItem
            // 
            this.legacyRebarFilesToolStripMenuItem.Name = "legacyRebarFilesToolStripMenuItem";
            this.legacyRebarFilesToolStripMenuItem.Size = new System.Drawing.Size(247, 28);
            this.legacyRebarFilesToolStripMenuItem.Text = "Legacy Rebar Files";
            this.legacyRebarFilesToolStripMenuItem.Click += new System.EventHandler(this.legacyRebarFilesToolStripMenuItem_Click);
            // 
            // contextMenuStrip3
            // 
            this.contextMenuStrip3.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStrip3.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addUnitToolStripMenuItem});
            this.contextMenuStrip3.Name = "contextMenuStrip3";
            this.contextMenuStrip3.Size = new System.Drawing.Size(118, 30);
            // 
            // addUnitToolStripMenuItem
            // 
            this.addUnitToolStripMenuItem.Name = "addUnitToolStripMenuItem";
            this.addUnitToolStripMenuItem.Size = new System.Drawing.Size(117, 26);
            this.addUnitToolStripMenuItem.Text = "Add Unit";
            this.addUnitToolStripMenuItem.Click += new System.EventHandler(this.addUnitToolStripMenuItem_Click);
            // 
            // contextMenuStrip2
            // 
            this.contextMenuStrip2.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addSubUnitToolStripMenuItem1,
            this.renameUnitToolStripMenuItem,
            this.deleteUnitToolStripMenuItem});
            this.contextMenuStrip2.Name = "contextMenuStrip2";
            this.contextMenuStrip2.ShowImageMargin = false;
            this.contextMenuStrip2.Size = new System.Drawing.Size(138, 76);
            // 
            // addSubUnitToolStripMenuItem1
            // 
            this.addSubUnitToolStripMenuItem1.Name = "addSubUnitToolStripMenuItem1";
            this.addSubUnitToolStripMenuItem1.Size = new System.Drawing.Size(137, 24);
            this.addSubUnitToolStripMenuItem1.Text = "Add SubUnit";
            this.addSubUnitToolStripMenuItem1.Click += new System.EventHandler(this.addSubUnitToolStripMenuItem1_Click);
            // 
            // renameUnitToolStripMenuItem
            // 
            this.renameUnitToolStripMenuItem.Name = "renameUnitToolStripMenuItem";
            this.renameUnitToolStripMenuItem.Size = new System.Drawing.Size(137, 24);
            this.renameUnitToolStripMenuItem.Text = "Rename Unit";
            this.renameUnitToolStripMenuItem.Click += new System.EventHandler(this.renameUnitToolStripMenuItem_Click);
            // 
            // deleteUnitToolStripMenuItem
            // 
            this.deleteUnitToolStripMenuItem.Name = "deleteUnitToolStripMenuItem";
            this.deleteUnitToolStripMenuItem.Size = new System.Drawing.Size(137, 24);
            this.deleteUnitToolStripMenuItem.Text = "Delete Unit";
            this.deleteUnitToolStripMenuItem.Click += new System.EventHandler(this.deleteUnitToolStripMenuItem_Click);
            // 
            // contextMenuStrip4
            // 
            this.contextMenuStrip4.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.contextMenuStrip4.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.renameSubUnitToolStripMenuItem,
            this.moveSubUnitLocationUpToolStripMenuItem,
            this.moveSubUnitLocationDownToolStripMenuItem,
            this.deleteSubUnitToolStripMenuItem});
            this.contextMenuStrip4.Name = "contextMenuStrip4";
            this.contextMenuStrip4.Size = new System.Drawing.Size(207, 100);
            // 
            // renameSubUnitToolStripMenuItem
            // 
            this.renameSubUnitToolStripMenuItem.Name = "renameSubUnitToolStripMenuItem";
            this.renameSubUnitToolStripMenuItem.Size = new System.Drawing.Size(206, 24);
            this.renameSubUnitToolStripMenuItem.Text = "Rename Unit";
            this.renameSubUnitToolStripMenuItem.Click += new System.EventHandler(this.renameSubUnitToolStripMenuItem_Click);
            // 
            // moveSubUnitLocationUpToolStripMenuItem
            // 
            this.moveSubUnitLocationUpToolStripMenuItem.Name = "moveSubUnitLocationUpToolStripMenuItem";
            this.moveSubUnitLocationUpToolStripMenuItem.Size = new System.Drawing.Size(206, 24);
            this.moveSubUnitLocationUpToolStripMenuItem.Text = "Move Unit Up";
            this.moveSubUnitLocationUpToolStripMenuItem.Click += new System.EventHandler(this.moveSubUnitLocationUpToolStripMenuItem_Click);
            // 
            // moveSubUnitLocationDownToolStripMenuItem
            // 
            this.moveSubUnitLocationDownToolStripMenuItem.Name = "moveSubUnitLocationDownToolStripMenuItem";
            this.moveSubUnitLocationDownToolStripMenuItem.Size = new System.Drawing.Size(206, 24);
            this.moveSubUnitLocationDownToolStripMenuItem.Text = "Move Unit Down";
            this.moveSubUnitLocationDownToolStripMenuItem.Click += new System.EventHandler(this.moveSubUnitLocationDownToolStripMenuItem_Click);
            // 
            // deleteSubUnitToolStripMenuItem
            // 
            this.deleteSubUnitToolStripMenuItem.Name = "deleteSubUnitToolStripMenuItem";
            this.deleteSubUnitToolStripMenuItem.Size = new System.Drawing.Size(206, 24);
            this.deleteSubUnitToolStripMenuItem.Text = "Delete Unit";
            this.deleteSubUnitToolStripMenuItem.Click += new System.EventHandler(this.deleteSubUnitToolStripMenuItem_Click);
            // 
            // DGVCards
            // 
            this.DGVCards.AllowUserToAddRows = false;
            this.DGVCards.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.DGVCards.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.BarSize,
            this.Designation,
            this.NoBars,
            this.BarType,
            this.VariedSets,
            this.A,
            this.G,
            this.B,
            this.BMax,
            this.C,
            this.CMax,
            this.D,
            this.DMax,
            this.E,
            this.EMax,
            this.F,
            this.FMax,
            this.H,
            this.J,
            this.K,
            this.N,
            this.O,
            this.CardStatus});
            this.DGVCards.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DGVCards.EnableHeadersVisualStyles = false;
            this.DGVCards.Location = new System.Drawing.Point(0, 0);
            this.DGVCards.Name = "DGVCards";
            this.DGVCards.Size = new System.Drawing.Size(1259, 772);
            this.DGVCards.TabIndex = 1;
            this.DGVCards.CurrentCellDirtyStateChanged += new System.EventHandler(this.DGVCards_CurrentCellDirtyStateChanged);
            this.DGVCards.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.DGVCards_DataBindingComplete);
            this.DGVCards.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.DGVCards_DataError);
            this.DGVCards.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.DGVCards_EditingControlShowing);
            this.DGVCards.SelectionChanged += new System.EventHandler(this.DGVCards_SelectionChanged);
            this.DGVCards.UserAddedRow += new System.Windows.Forms.DataGridViewRowEventHandler(this.DGVCards_UserAddedRow);
            this.DGVCards.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellClick);
            this.DGVCards.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellContentClick);
            this.DGVCards.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellDoubleClick);
            this.DGVCards.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.DGVCards_CellFormatting);
            this.DGVCards.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellLeave);
            this.DGVCards.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DGVCards_CellMouseDown);
            this.DGVCards.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellValidated);
            this.DGVCards.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellValueChanged);
            this.DGVCards.ColumnAdded += new System.Windows.Forms.DataGridViewColumnEventHandler(this.DGVCards_ColumnAdded);
            this.DGVCards.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DGVCards_MouseDown);
            this.DGVCards.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.DGVCards_CellEnter);
            this.DGVCards.CellMouseMove += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DGVCards_CellMouseMove);
            this.DGVCards.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.DGVCards_CellMouseUp);
            this.DGVCards.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.DGVCards_CellValidating);
            this.DGVCards.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DGVCards_KeyDown);
            this.DGVCards.MouseUp += new System.Windows.Forms.MouseEventHandler(this.DGVCards_MouseUp);
            // 
            // BarSize
            // 
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.White;
            this.BarSize.DefaultCellStyle = dataGridViewCellStyle1;
            this.BarSize.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing;
            this.BarSize.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BarSize.HeaderText = "Bar Size";
            this.BarSize.Items.AddRange(new object[] {
            "3",
            "4",
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "14",
            "18"});
            this.BarSize.MaxDropDownItems = 11;
            this.BarSize.Name = "BarSize";
            this.BarSize.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.BarSize.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.BarSize.Width = 80;
            // 
            // Designation
            // 
            dataGridViewCellStyle2.BackColor = System.Drawing.Color.White;
            this.Designation.DefaultCellStyle = dataGridViewCellStyle2;
            this.Designation.HeaderText = "Designation";
            this.Designation.Name = "Designation";
            this.Designation.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.Designation.Width = 120;
            // 
            // NoBars
            // 
            dataGridViewCellStyle3.BackColor = System.Drawing.Color.White;
            this.NoBars.DefaultCellStyle = dataGridViewCellStyle3;
            this.NoBars.HeaderText = "No. Bars";
            this.NoBars.Name = "NoBars";
            this.NoBars.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.NoBars.Width = 80;
            // 
            // BarType
            // 
            this.BarType.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing;
            this.BarType.HeaderText = "BarType";
            this.BarType.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "12",
            "13",
            "14",
            "15",
            "16",
            "17",
            "18",
            "19",
            "20",
            "21",
            "22",
            "23",
            "24",
            "25",
            "26",
            "27",
            "28",
            "29",
            "30",
            "31",
            "32",
            "33",
            "34",
            "35",
            "36",
            "37",
            "38",
            "39",
            "40",
            "41",
            "42",
            "43"});
            this.BarType.Name = "BarType";
            this.BarType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.BarType.Width = 80;
            // 
            // VariedSets
            // 
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.BackColor = System.Drawing.Color.Tan;
            this.VariedSets.DefaultCellStyle = dataGridViewCellStyle4;
            this.VariedSets.HeaderText = "Varied Sets";
            this.VariedSets.Name = "VariedSets";
            this.VariedSets.Width = 56;
            // 
            // A
            // 
            this.A.HeaderText = "A Style";
            this.A.Items.AddRange(new object[] {
            "S",
            "F"});
            this.A.Name = "A";
            this.A.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.A.Width = 80;
            // 
            // G
            // 
            this.G.HeaderText = "G Style";
            this.G.Items.AddRange(new object[] {
            "S",
            "F",
            "V",
            "X"});
            this.G.Name = "G";
            this.G.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.G.Width = 80;
            // 
            // B
            // 
            this.B.HeaderText = "B";
            this.B.Name = "B";
            this.B.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.B.Width = 80;
            // 
            // BMax
            // 
            this.BMax.HeaderText = "";
            this.BMax.Name = "BMax";
            this.BMax.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.BMax.Width = 80;
            // 
            // C
            // 
            this.C.HeaderText = "C";
            this.C.Name = "C";
            this.C.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.C.Width = 80;
            // 
            // CMax
            // 
            this.CMax.HeaderText = "";
            this.CMax.Name = "CMax";
            this.CMax.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.CMax.Width = 80;
            // 
            // D
            // 
            this.D.HeaderText = "D";
            this.D.Name = "D";
            this.D.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.D.Width = 80;
            // 
            // DMax
            // 
            this.DMax.HeaderText = "D Max";
            this.DMax.Name = "DMax";
            this.DMax.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.DMax.Width = 80;
            // 
            // E
            // 
            this.E.HeaderText = "E";
            this.E.Name = "E";
            this.E.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.E.Width = 80;
            // 
            // EMax
            // 
            this.EMax.HeaderText = "E Max";
            this.EMax.Name = "EMax";
            this.EMax.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.EMax.Width = 80;
            // 
            // F
            // 
            this.F.HeaderText = "F";
            this.F.Name = "F";
            this.F.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.F.Width = 80;
            // 
            // FMax
            // 
            this.FMax.HeaderText = "F Max";
            this.FMax.Name = "FMax";
            this.FMax.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.FMax.Width = 80;
            // 
            // H
            // 
            this.H.HeaderText = "H";
            this.H.Name = "H";
            this.H.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.H.Width = 80;
            // 
            // J
            // 
            this.J.HeaderText = "J";
            this.J.Name = "J";
            this.J.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.J.Width = 80;
            // 
            // K
            // 
            this.K.HeaderText = "K";
            this.K.Name = "K";
            this.K.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.K.Width = 80;
            // 
            // N
            // 
            this.N.HeaderText = "N";
            this.N.Name = "N";
            this.N.Width = 80;
            // 
            // O
            // 
            this.O.HeaderText = "O";
            this.O.Name = "O";
            this.O.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.O.Width = 80;
            // 
            // CardStatus
            // 
            this.CardStatus.HeaderText = "CardStatus";
            this.CardStatus.Name = "CardStatus";
            this.CardStatus.ReadOnly = true;
            this.CardStatus.Width = 80;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1897, 772);
            this.Controls.Add(this.splitContainer1);
            this.Font = new System.Drawing.Font("Times New Roman", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Rebar";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureboxG)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureboxA)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.contextMenuStrip3.ResumeLayout(false);
            this.contextMenuStrip2.ResumeLayout(false);
            this.contextMenuStrip4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DGVCards)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TreeView TVunits;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.DataGridView DGVCards;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem loadToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem clearToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem unitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createUnitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem addSubUnitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem reportToolStripMenuItem;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem cutSelectedRowsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem copySelectedRowsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pasteCutRowsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteSelectedRowsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pasteCopiedRowsToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip2;
        private System.Windows.Forms.ToolStripMenuItem addSubUnitToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem renameUnitToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip3;
        private System.Windows.Forms.ToolStripMenuItem addUnitToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip4;
        private System.Windows.Forms.ToolStripMenuItem renameSubUnitToolStripMenuItem;
        private System.Windows.Forms.Label lblG;
        private System.Windows.Forms.Label lblA;
        private System.Windows.Forms.PictureBox pictureboxG;
        private System.Windows.Forms.PictureBox pictureboxA;
        private System.Windows.Forms.Label lblBarType;
        private System.Windows.Forms.ToolStripMenuItem deleteSubUnitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteUnitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ToolStripMenuItem importToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem pelteLinBoxCulvertToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem legacyRebarFilesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem moveSubUnitLocationUpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem moveSubUnitLocationDownToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem compatibleToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem2;
        private System.Windows.Forms.DataGridViewComboBoxColumn BarSize;
        private System.Windows.Forms.DataGridViewTextBoxColumn Designation;
        private System.Windows.Forms.DataGridViewTextBoxColumn NoBars;
        private System.Windows.Forms.DataGridViewComboBoxColumn BarType;
        private System.Windows.Forms.DataGridViewTextBoxColumn VariedSets;
        private System.Windows.Forms.DataGridViewComboBoxColumn A;
        private System.Windows.Forms.DataGridViewComboBoxColumn G;
        private System.Windows.Forms.DataGridViewTextBoxColumn B;
        private System.Windows.Forms.DataGridViewTextBoxColumn BMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn C;
        private System.Windows.Forms.DataGridViewTextBoxColumn CMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn D;
        private System.Windows.Forms.DataGridViewTextBoxColumn DMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn E;
        private System.Windows.Forms.DataGridViewTextBoxColumn EMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn F;
        private System.Windows.Forms.DataGridViewTextBoxColumn FMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn H;
        private System.Windows.Forms.DataGridViewTextBoxColumn J;
        private System.Windows.Forms.DataGridViewTextBoxColumn K;
        private System.Windows.Forms.DataGridViewTextBoxColumn N;
        private System.Windows.Forms.DataGridViewTextBoxColumn O;
        private System.Windows.Forms.DataGridViewTextBoxColumn CardStatus;
    }
}
