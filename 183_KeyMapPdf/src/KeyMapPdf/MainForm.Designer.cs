using System.ComponentModel;
using System.Windows.Forms;

namespace KeyMapPdf
{
  partial class MainForm
  {
    protected override void Dispose(bool disposing)
    {
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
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
      this.btnGO = new System.Windows.Forms.Button();
      this.panel1 = new System.Windows.Forms.Panel();
      this.scaleBox = new System.Windows.Forms.GroupBox();
      this.scaleNumeric = new KeyMapPdf.PercentageUpDown();
      this.smallScaleRB = new System.Windows.Forms.RadioButton();
      this.mediumScaleRB = new System.Windows.Forms.RadioButton();
      this.largeScaleRB = new System.Windows.Forms.RadioButton();
      this.scaleScrollBar = new System.Windows.Forms.HScrollBar();
      this.btnAttach = new System.Windows.Forms.Button();
      this.chkFedFund = new System.Windows.Forms.CheckBox();
      this.lblCoMap = new System.Windows.Forms.Label();
      this.txtCoMap = new System.Windows.Forms.TextBox();
      this.btnCoBrowse = new System.Windows.Forms.Button();
      this.btnDGNNew = new System.Windows.Forms.Button();
      this.lblDGN = new System.Windows.Forms.Label();
      this.txtDGNFile = new System.Windows.Forms.TextBox();
      this.btnClipMap = new System.Windows.Forms.Button();
      this.cboType = new System.Windows.Forms.ComboBox();
      this.lblType = new System.Windows.Forms.Label();
      this.panel1.SuspendLayout();
      this.scaleBox.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.scaleNumeric)).BeginInit();
      this.SuspendLayout();
      // 
      // btnGO
      // 
      this.btnGO.Location = new System.Drawing.Point(165, 223);
      this.btnGO.Name = "btnGO";
      this.btnGO.Size = new System.Drawing.Size(98, 23);
      this.btnGO.TabIndex = 20;
      this.btnGO.Text = "Define Clip Area";
      this.btnGO.UseVisualStyleBackColor = true;
      this.btnGO.EnabledChanged += new System.EventHandler(this.btnGO_EnabledChanged);
      this.btnGO.Click += new System.EventHandler(this.btnGO_Click);
      // 
      // panel1
      // 
      this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                  | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.panel1.BackColor = System.Drawing.SystemColors.Control;
      this.panel1.Controls.Add(this.scaleBox);
      this.panel1.Controls.Add(this.btnAttach);
      this.panel1.Controls.Add(this.chkFedFund);
      this.panel1.Controls.Add(this.lblCoMap);
      this.panel1.Controls.Add(this.txtCoMap);
      this.panel1.Controls.Add(this.btnCoBrowse);
      this.panel1.Controls.Add(this.btnDGNNew);
      this.panel1.Controls.Add(this.lblDGN);
      this.panel1.Controls.Add(this.txtDGNFile);
      this.panel1.Controls.Add(this.btnClipMap);
      this.panel1.Controls.Add(this.cboType);
      this.panel1.Controls.Add(this.lblType);
      this.panel1.Controls.Add(this.btnGO);
      this.panel1.Location = new System.Drawing.Point(0, 0);
      this.panel1.Name = "panel1";
      this.panel1.Size = new System.Drawing.Size(421, 270);
      this.panel1.TabIndex = 5;
      // 
      // scaleBox
      // 
      this.scaleBox.Controls.Add(this.scaleNumeric);
      this.scaleBox.Controls.Add(this.smallScaleRB);
      this.scaleBox.Controls.Add(this.mediumScaleRB);
      this.scaleBox.Controls.Add(this.largeScaleRB);
      this.scaleBox.Controls.Add(this.scaleScrollBar);
      this.scaleBox.Location = new System.Drawing.Point(24, 119);
      this.scaleBox.Name = "scaleBox";
      this.scaleBox.Size = new System.Drawing.Size(380, 80);
      this.scaleBox.TabIndex = 27;
      this.scaleBox.TabStop = false;
      this.scaleBox.Text = "Scale";
      // 
      // scaleNumeric
      // 
      this.scaleNumeric.Location = new System.Drawing.Point(312, 51);
      this.scaleNumeric.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.scaleNumeric.Name = "scaleNumeric";
      this.scaleNumeric.Size = new System.Drawing.Size(62, 20);
      this.scaleNumeric.TabIndex = 31;
      this.scaleNumeric.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
      this.scaleNumeric.ValueChanged += new System.EventHandler(this.scaleNumeric_ValueChanged);
      // 
      // smallScaleRB
      // 
      this.smallScaleRB.AutoSize = true;
      this.smallScaleRB.Checked = true;
      this.smallScaleRB.Location = new System.Drawing.Point(30, 19);
      this.smallScaleRB.Name = "smallScaleRB";
      this.smallScaleRB.Size = new System.Drawing.Size(50, 17);
      this.smallScaleRB.TabIndex = 29;
      this.smallScaleRB.TabStop = true;
      this.smallScaleRB.Text = "Small";
      this.smallScaleRB.UseVisualStyleBackColor = true;
      this.smallScaleRB.CheckedChanged += new System.EventHandler(this.smallScaleRB_CheckedChanged);
      // 
      // mediumScaleRB
      // 
      this.mediumScaleRB.AutoSize = true;
      this.mediumScaleRB.Location = new System.Drawing.Point(119, 19);
      this.mediumScaleRB.Name = "mediumScaleRB";
      this.mediumScaleRB.Size = new System.Drawing.Size(62, 17);
      this.mediumScaleRB.TabIndex = 28;
      this.mediumScaleRB.Text = "Medium";
      this.mediumScaleRB.UseVisualStyleBackColor = true;
      this.mediumScaleRB.CheckedChanged += new System.EventHandler(this.mediumScaleRB_CheckedChanged);
      // 
      // largeScaleRB
      // 
      this.largeScaleRB.AutoSize = true;
      this.largeScaleRB.Location = new System.Drawing.Point(221, 19);
      this.largeScaleRB.Name = "largeScaleRB";
      this.largeScaleRB.Size = new System.Drawing.Size(52, 17);
      this.largeScaleRB.TabIndex = 27;
      this.largeScaleRB.Text = "Large";
      this.largeScaleRB.UseVisualStyleBackColor = true;
      this.largeScaleRB.CheckedChanged += new System.EventHandler(this.largeScaleRB_CheckedChanged);
      // 
      // scaleScrollBar
      // 
      this.scaleScrollBar.Location = new System.Drawing.Point(12, 51);
      this.scaleScrollBar.Maximum = 109;
      this.scaleScrollBar.Minimum = 1;
      this.scaleScrollBar.Name = "scaleScrollBar";
      this.scaleScrollBar.Size = new System.Drawing.Size(286, 21);
      this.scaleScrollBar.TabIndex = 25;
      this.scaleScrollBar.Value = 1;
      this.scaleScrollBar.Scroll += new System.Windows.Forms.ScrollEventHandler(this.scaleScrollBar_Scroll);
      // 
      // btnAttach
      // 
      this.btnAttach.Location = new System.Drawing.Point(24, 223);
      this.btnAttach.Name = "btnAttach";
      this.btnAttach.Size = new System.Drawing.Size(98, 23);
      this.btnAttach.TabIndex = 18;
      this.btnAttach.Text = "Attach Map";
      this.btnAttach.UseVisualStyleBackColor = true;
      this.btnAttach.Click += new System.EventHandler(this.btnAttach_Click);
      // 
      // chkFedFund
      // 
      this.chkFedFund.AutoSize = true;
      this.chkFedFund.Location = new System.Drawing.Point(283, 18);
      this.chkFedFund.Name = "chkFedFund";
      this.chkFedFund.Size = new System.Drawing.Size(124, 17);
      this.chkFedFund.TabIndex = 2;
      this.chkFedFund.Text = "Use Federal Funding";
      this.chkFedFund.UseVisualStyleBackColor = true;
      // 
      // lblCoMap
      // 
      this.lblCoMap.AutoSize = true;
      this.lblCoMap.Location = new System.Drawing.Point(11, 86);
      this.lblCoMap.Name = "lblCoMap";
      this.lblCoMap.Size = new System.Drawing.Size(62, 13);
      this.lblCoMap.TabIndex = 18;
      this.lblCoMap.Text = "Map Name:";
      // 
      // txtCoMap
      // 
      this.txtCoMap.Location = new System.Drawing.Point(76, 83);
      this.txtCoMap.Name = "txtCoMap";
      this.txtCoMap.Size = new System.Drawing.Size(274, 20);
      this.txtCoMap.TabIndex = 5;
      this.txtCoMap.Text = "#";
      this.txtCoMap.TextChanged += new System.EventHandler(this.txtCoMap_TextChanged);
      // 
      // btnCoBrowse
      // 
      this.btnCoBrowse.Location = new System.Drawing.Point(354, 81);
      this.btnCoBrowse.Name = "btnCoBrowse";
      this.btnCoBrowse.Size = new System.Drawing.Size(61, 23);
      this.btnCoBrowse.TabIndex = 6;
      this.btnCoBrowse.Text = "Browse...";
      this.btnCoBrowse.UseVisualStyleBackColor = true;
      this.btnCoBrowse.Click += new System.EventHandler(this.btnCoBrowse_Click);
      // 
      // btnDGNNew
      // 
      this.btnDGNNew.Location = new System.Drawing.Point(354, 54);
      this.btnDGNNew.Name = "btnDGNNew";
      this.btnDGNNew.Size = new System.Drawing.Size(47, 23);
      this.btnDGNNew.TabIndex = 4;
      this.btnDGNNew.Text = "New...";
      this.btnDGNNew.UseVisualStyleBackColor = true;
      this.btnDGNNew.Click += new System.EventHandler(this.btnDGNNew_Click);
      // 
      // lblDGN
      // 
      this.lblDGN.AutoSize = true;
      this.lblDGN.Location = new System.Drawing.Point(8, 59);
      this.lblDGN.Name = "lblDGN";
      this.lblDGN.Size = new System.Drawing.Size(65, 13);
      this.lblDGN.TabIndex = 14;
      this.lblDGN.Text = "DGN Name:";
      // 
      // txtDGNFile
      // 
      this.txtDGNFile.Location = new System.Drawing.Point(75, 56);
      this.txtDGNFile.Name = "txtDGNFile";
      this.txtDGNFile.ReadOnly = true;
      this.txtDGNFile.Size = new System.Drawing.Size(275, 20);
      this.txtDGNFile.TabIndex = 3;
      this.txtDGNFile.Text = "#";
      // 
      // btnClipMap
      // 
      this.btnClipMap.Location = new System.Drawing.Point(306, 223);
      this.btnClipMap.Name = "btnClipMap";
      this.btnClipMap.Size = new System.Drawing.Size(98, 23);
      this.btnClipMap.TabIndex = 21;
      this.btnClipMap.Text = "Clip Key Map";
      this.btnClipMap.UseVisualStyleBackColor = true;
      this.btnClipMap.Click += new System.EventHandler(this.btnClipMap_Click);
      // 
      // cboType
      // 
      this.cboType.FormattingEnabled = true;
      this.cboType.Location = new System.Drawing.Point(92, 16);
      this.cboType.Name = "cboType";
      this.cboType.Size = new System.Drawing.Size(125, 21);
      this.cboType.TabIndex = 1;
      // 
      // lblType
      // 
      this.lblType.AutoSize = true;
      this.lblType.Location = new System.Drawing.Point(8, 19);
      this.lblType.Name = "lblType";
      this.lblType.Size = new System.Drawing.Size(79, 13);
      this.lblType.TabIndex = 7;
      this.lblType.Text = "Key Map Type:";
      // 
      // MainForm
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.AutoSize = true;
      this.BackColor = System.Drawing.Color.White;
      this.ClientSize = new System.Drawing.Size(421, 269);
      this.Controls.Add(this.panel1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "MainForm";
      this.Text = "Key Map Sheet Clip PDF";
      this.Activated += new System.EventHandler(this.MainForm_Activated);
      this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MainForm_FormClosed);
      this.panel1.ResumeLayout(false);
      this.panel1.PerformLayout();
      this.scaleBox.ResumeLayout(false);
      this.scaleBox.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.scaleNumeric)).EndInit();
      this.ResumeLayout(false);

    }
    #endregion

    private System.ComponentModel.IContainer components = null;
    private Button btnGO;
    private Panel panel1;
    private ComboBox cboType;
    private Label lblType;
    private Label lblCoMap;
    private TextBox txtCoMap;
    private Button btnCoBrowse;
    private Button btnDGNNew;
    private Label lblDGN;
    private Button btnClipMap;
    private CheckBox chkFedFund;
    public TextBox txtDGNFile;
    private Button btnAttach;
    private HScrollBar scaleScrollBar;
    private GroupBox scaleBox;
    private RadioButton smallScaleRB;
    private RadioButton mediumScaleRB;
    private RadioButton largeScaleRB;
    private PercentageUpDown scaleNumeric;
  }
}
