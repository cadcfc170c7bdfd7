using System.Drawing;

namespace ModelNavigator
{
  partial class FormNavigator
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    #region Private variables
    //-----------------------------------------------------------------------------*

    private Program program;
    private System.Windows.Forms.Button buttonFirstModel;
    private System.Windows.Forms.Button buttonPrevious;
    private System.Windows.Forms.Button buttonLastModel;
    private System.Windows.Forms.Button buttonNext;
    private System.Windows.Forms.ComboBox comboBoxModelNames;
    private bool firstKeyPress = true;
    private System.Windows.Forms.CheckBox checkBoxDesign;
    private System.Windows.Forms.CheckBox checkBoxDrawing;
    private System.Windows.Forms.CheckBox checkBoxSheet;
    private System.Windows.Forms.GroupBox groupBox1;

    //-----------------------------------------------------------------------------*
    #endregion

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose (bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose (disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager (typeof (FormNavigator));
      this.buttonFirstModel = new System.Windows.Forms.Button();
      this.buttonPrevious = new System.Windows.Forms.Button();
      this.buttonLastModel = new System.Windows.Forms.Button();
      this.buttonNext = new System.Windows.Forms.Button();
      this.comboBoxModelNames = new System.Windows.Forms.ComboBox();
      this.checkBoxDesign = new System.Windows.Forms.CheckBox();
      this.checkBoxDrawing = new System.Windows.Forms.CheckBox();
      this.checkBoxSheet = new System.Windows.Forms.CheckBox();
      this.groupBox1 = new System.Windows.Forms.GroupBox();
      this.groupBox1.SuspendLayout();
      this.SuspendLayout();
      // 
      // buttonFirstModel
      // 
      this.buttonFirstModel.Location = new System.Drawing.Point (12, 14);
      this.buttonFirstModel.Name = "buttonFirstModel";
      this.buttonFirstModel.Size = new System.Drawing.Size (38, 23);
      this.buttonFirstModel.TabIndex = 0;
      this.buttonFirstModel.Text = "| <";
      this.buttonFirstModel.UseVisualStyleBackColor = true;
      this.buttonFirstModel.Click += new System.EventHandler (this.buttonFirstModel_Click);
      // 
      // buttonPrevious
      // 
      this.buttonPrevious.Location = new System.Drawing.Point (56, 14);
      this.buttonPrevious.Name = "buttonPrevious";
      this.buttonPrevious.Size = new System.Drawing.Size (28, 23);
      this.buttonPrevious.TabIndex = 1;
      this.buttonPrevious.Text = "<<";
      this.buttonPrevious.UseVisualStyleBackColor = true;
      this.buttonPrevious.Click += new System.EventHandler (this.buttonPrevious_Click);
      // 
      // buttonLastModel
      // 
      this.buttonLastModel.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.buttonLastModel.Location = new System.Drawing.Point (417, 14);
      this.buttonLastModel.Name = "buttonLastModel";
      this.buttonLastModel.Size = new System.Drawing.Size (38, 23);
      this.buttonLastModel.TabIndex = 3;
      this.buttonLastModel.Text = "> |";
      this.buttonLastModel.UseVisualStyleBackColor = true;
      this.buttonLastModel.Click += new System.EventHandler (this.buttonLastModel_Click);
      // 
      // buttonNext
      // 
      this.buttonNext.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.buttonNext.Location = new System.Drawing.Point (381, 14);
      this.buttonNext.Name = "buttonNext";
      this.buttonNext.Size = new System.Drawing.Size (28, 23);
      this.buttonNext.TabIndex = 2;
      this.buttonNext.Text = ">>";
      this.buttonNext.UseVisualStyleBackColor = true;
      this.buttonNext.Click += new System.EventHandler (this.buttonNext_Click);
      // 
      // comboBoxModelNames
      // 
      this.comboBoxModelNames.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.comboBoxModelNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.comboBoxModelNames.FormattingEnabled = true;
      this.comboBoxModelNames.Location = new System.Drawing.Point (90, 14);
      this.comboBoxModelNames.Name = "comboBoxModelNames";
      this.comboBoxModelNames.Size = new System.Drawing.Size (287, 21);
      this.comboBoxModelNames.TabIndex = 4;
      this.comboBoxModelNames.SelectedIndexChanged += new System.EventHandler (this.comboBoxModelNames_SelectedIndexChanged);
      // 
      // checkBoxDesign
      // 
      this.checkBoxDesign.AutoSize = true;
      this.checkBoxDesign.Checked = true;
      this.checkBoxDesign.CheckState = System.Windows.Forms.CheckState.Checked;
      this.checkBoxDesign.Location = new System.Drawing.Point (18, 19);
      this.checkBoxDesign.Name = "checkBoxDesign";
      this.checkBoxDesign.Size = new System.Drawing.Size (112, 19);
      this.checkBoxDesign.TabIndex = 5;
      this.checkBoxDesign.Text = "Design Models";
      this.checkBoxDesign.UseVisualStyleBackColor = true;
      this.checkBoxDesign.CheckedChanged += new System.EventHandler (this.checkBoxDesign_CheckedChanged);
      // 
      // checkBoxDrawing
      // 
      this.checkBoxDrawing.AutoSize = true;
      this.checkBoxDrawing.Checked = true;
      this.checkBoxDrawing.CheckState = System.Windows.Forms.CheckState.Checked;
      this.checkBoxDrawing.Location = new System.Drawing.Point (18, 42);
      this.checkBoxDrawing.Name = "checkBoxDrawing";
      this.checkBoxDrawing.Size = new System.Drawing.Size (119, 19);
      this.checkBoxDrawing.TabIndex = 6;
      this.checkBoxDrawing.Text = "Drawing Models";
      this.checkBoxDrawing.UseVisualStyleBackColor = true;
      this.checkBoxDrawing.CheckedChanged += new System.EventHandler (this.checkBoxDrawing_CheckedChanged);
      // 
      // checkBoxSheet
      // 
      this.checkBoxSheet.AutoSize = true;
      this.checkBoxSheet.Checked = true;
      this.checkBoxSheet.CheckState = System.Windows.Forms.CheckState.Checked;
      this.checkBoxSheet.Location = new System.Drawing.Point (18, 65);
      this.checkBoxSheet.Name = "checkBoxSheet";
      this.checkBoxSheet.Size = new System.Drawing.Size (105, 19);
      this.checkBoxSheet.TabIndex = 7;
      this.checkBoxSheet.Text = "Sheet Models";
      this.checkBoxSheet.UseVisualStyleBackColor = true;
      this.checkBoxSheet.CheckedChanged += new System.EventHandler (this.checkBoxSheet_CheckedChanged);
      // 
      // groupBox1
      // 
      this.groupBox1.Controls.Add (this.checkBoxDesign);
      this.groupBox1.Controls.Add (this.checkBoxSheet);
      this.groupBox1.Controls.Add (this.checkBoxDrawing);
      this.groupBox1.Location = new System.Drawing.Point (12, 47);
      this.groupBox1.Name = "groupBox1";
      this.groupBox1.Size = new System.Drawing.Size (139, 87);
      this.groupBox1.TabIndex = 8;
      this.groupBox1.TabStop = false;
      this.groupBox1.Text = "Model Types";
      // 
      // FormNavigator
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF (6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size (467, 140);
      this.Controls.Add (this.groupBox1);
      this.Controls.Add (this.comboBoxModelNames);
      this.Controls.Add (this.buttonLastModel);
      this.Controls.Add (this.buttonNext);
      this.Controls.Add (this.buttonPrevious);
      this.Controls.Add (this.buttonFirstModel);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
      this.Icon = ((System.Drawing.Icon) (resources.GetObject ("$this.Icon")));
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "FormNavigator";
      this.Text = "Model Navigator";
      this.KeyUp += new System.Windows.Forms.KeyEventHandler (this.keyUp);
      this.groupBox1.ResumeLayout (false);
      this.groupBox1.PerformLayout();
      this.ResumeLayout (false);

    }

    #endregion

  } // end FormNavigator

} // end namespace ModelNavigator
