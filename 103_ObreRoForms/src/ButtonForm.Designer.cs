namespace ObreRo.Forms
{
    partial class ButtonForm
    {
        private System.Windows.Forms.TextBox txtButtonText;
        private System.Windows.Forms.BindingSource bindingSourceButtonData;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtButtonCommand;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtButtonHelpSource;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtButtonImage;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtButtonLargeImage;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.PictureBox pictureBoxButton;
        private System.Windows.Forms.OpenFileDialog openFileDialogImage;
        private System.Windows.Forms.OpenFileDialog openFileDialogLargeImage;
        private System.Windows.Forms.OpenFileDialog openFileDialogHelpSource;
        private System.Windows.Forms.Button btnSelectButtonHelpSource;
        private System.Windows.Forms.Button btnSelectButtonLargeImage;
        private System.Windows.Forms.Button btnSelectButtonImage;
        private System.Windows.Forms.BindingSource bindingSourceToolTipData;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txtToolTipContent;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.TextBox txtToolTipCommandText;
        private System.Windows.Forms.TextBox txtToolTipExpandedContent;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Button btnTestButtonHelp;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.GroupBox groupBoxCommandType;
        private System.Windows.Forms.RadioButton radioButtonCommand;
        private System.Windows.Forms.RadioButton radioButtonURL;
        private System.Windows.Forms.RadioButton radioButtonPELTELINApplication;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txtButtonOrientation;
        private System.Windows.Forms.TextBox txtButtonSize;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtToolTipTitle;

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
            this.txtButtonText = new System.Windows.Forms.TextBox();
            this.bindingSourceButtonData = new System.Windows.Forms.BindingSource(this.components);
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtButtonCommand = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtButtonHelpSource = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtButtonImage = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txtButtonLargeImage = new System.Windows.Forms.TextBox();
            this.btnOk = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label18 = new System.Windows.Forms.Label();
            this.btnTestButtonHelp = new System.Windows.Forms.Button();
            this.groupBoxCommandType = new System.Windows.Forms.GroupBox();
            this.radioButtonCommand = new System.Windows.Forms.RadioButton();
            this.radioButtonURL = new System.Windows.Forms.RadioButton();
            this.radioButtonPELTELINApplication = new System.Windows.Forms.RadioButton();
            this.label8 = new System.Windows.Forms.Label();
            this.btnSelectButtonHelpSource = new System.Windows.Forms.Button();
            this.txtButtonOrientation = new System.Windows.Forms.TextBox();
            this.txtButtonSize = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.pictureBoxButton = new System.Windows.Forms.PictureBox();
            this.btnSelectButtonLargeImage = new System.Windows.Forms.Button();
            this.btnSelectButtonImage = new System.Windows.Forms.Button();
            this.openFileDialogImage = new System.Windows.Forms.OpenFileDialog();
            this.openFileDialogLargeImage = new System.Windows.Forms.OpenFileDialog();
            this.openFileDialogHelpSource = new System.Windows.Forms.OpenFileDialog();
            this.label12 = new System.Windows.Forms.Label();
            this.txtToolTipContent = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txtToolTipCommandText = new System.Windows.Forms.TextBox();
            this.txtToolTipExpandedContent = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.txtToolTipTitle = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.bindingSourceToolTipData = new System.Windows.Forms.BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceButtonData)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.groupBoxCommandType.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxButton)).BeginInit();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceToolTipData)).BeginInit();
            this.SuspendLayout();
            // 
            // txtButtonText
            //
            this.txtButtonText.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "Text", true));
            this.txtButtonText.Location = new System.Drawing.Point(130, 19);
            this.txtButtonText.Name = "txtButtonText";
            this.txtButtonText.Size = new System.Drawing.Size(328, 20);
            this.txtButtonText.TabIndex = 0; 
            // 
            // bindingSourceButtonData
            // 
            this.bindingSourceButtonData.DataSource = typeof(TalleRio.Data_Classes.ButtonData);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(62, 22);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(62, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Button Text";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(47, 129);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(54, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "Command";
            // 
            // txtButtonCommand
            // 
            this.txtButtonCommand.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "CommandParameter", true));
            this.txtButtonCommand.Location = new System.Drawing.Point(107, 126);
            this.txtButtonCommand.Name = "txtButtonCommand";
            this.txtButtonCommand.Size = new System.Drawing.Size(351, 20);
            this.txtButtonCommand.TabIndex = 4;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(35, 216);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(66, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Help Source";
            // 
            // txtButtonHelpSource
            // 
            this.txtButtonHelpSource.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "HelpSource", true));
            this.txtButtonHelpSource.Location = new System.Drawing.Point(107, 213);
            this.txtButtonHelpSource.Name = "txtButtonHelpSource";
            this.txtButtonHelpSource.Size = new System.Drawing.Size(321, 20);
            this.txtButtonHelpSource.TabIndex = 9;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(46, 158);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(55, 13);
            this.label5.TabIndex = 9;
            this.label5.Text = "Image File";
            // 
            // txtButtonImage
            // 
            this.txtButtonImage.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "Image", true));
            this.txtButtonImage.Location = new System.Drawing.Point(107, 155);
            this.txtButtonImage.Name = "txtButtonImage";
            this.txtButtonImage.Size = new System.Drawing.Size(321, 20);
            this.txtButtonImage.TabIndex = 5;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(35, 187);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(66, 13);
            this.label6.TabIndex = 11;
            this.label6.Text = "Large Image";
            // 
            // txtButtonLargeImage
            // 
            this.txtButtonLargeImage.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "LargeImage", true));
            this.txtButtonLargeImage.Location = new System.Drawing.Point(107, 184);
            this.txtButtonLargeImage.Name = "txtButtonLargeImage";
            this.txtButtonLargeImage.Size = new System.Drawing.Size(321, 20);
            this.txtButtonLargeImage.TabIndex = 7;
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(399, 663);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 3;
            this.btnOk.Text = "OK";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label18);
            this.groupBox1.Controls.Add(this.btnTestButtonHelp);
            this.groupBox1.Controls.Add(this.groupBoxCommandType);
            this.groupBox1.Controls.Add(this.label8);
            this.groupBox1.Controls.Add(this.btnSelectButtonHelpSource);
            this.groupBox1.Controls.Add(this.txtButtonOrientation);
            this.groupBox1.Controls.Add(this.txtButtonText);
            this.groupBox1.Controls.Add(this.txtButtonSize);
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.pictureBoxButton);
            this.groupBox1.Controls.Add(this.btnSelectButtonLargeImage);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.btnSelectButtonImage);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.txtButtonCommand);
            this.groupBox1.Controls.Add(this.txtButtonHelpSource);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.txtButtonImage);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.txtButtonLargeImage);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Location = new System.Drawing.Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(464, 273);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Button Data";
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(20, 91);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(81, 13);
            this.label18.TabIndex = 22;
            this.label18.Text = "Command Type";
            // 
            // btnTestButtonHelp
            // 
            this.btnTestButtonHelp.Location = new System.Drawing.Point(107, 239);
            this.btnTestButtonHelp.Name = "btnTestButtonHelp";
            this.btnTestButtonHelp.Size = new System.Drawing.Size(100, 23);
            this.btnTestButtonHelp.TabIndex = 11;
            this.btnTestButtonHelp.Text = "Test Help Link";
            this.btnTestButtonHelp.UseVisualStyleBackColor = true;
            this.btnTestButtonHelp.Click += new System.EventHandler(this.btnTestButtonHelp_Click);
            // 
            // groupBoxCommandType
            // 
            this.groupBoxCommandType.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.groupBoxCommandType.Controls.Add(this.radioButtonCommand);
            this.groupBoxCommandType.Controls.Add(this.radioButtonURL);
            this.groupBoxCommandType.Controls.Add(this.radioButtonPELTELINApplication);
            this.groupBoxCommandType.Location = new System.Drawing.Point(107, 75);
            this.groupBoxCommandType.Name = "groupBoxCommandType";
            this.groupBoxCommandType.Size = new System.Drawing.Size(351, 40);
            this.groupBoxCommandType.TabIndex = 21;
            this.groupBoxCommandType.TabStop = false;
            // 
            // radioButtonCommand
            // 
            this.radioButtonCommand.AutoSize = true;
            this.radioButtonCommand.Location = new System.Drawing.Point(11, 14);
            this.radioButtonCommand.Name = "radioButtonCommand";
            this.radioButtonCommand.Size = new System.Drawing.Size(95, 17);
            this.radioButtonCommand.TabIndex = 1;
            this.radioButtonCommand.Text = "Command Line";
            this.radioButtonCommand.UseVisualStyleBackColor = true;
            this.radioButtonCommand.CheckedChanged += new System.EventHandler(this.radioButtonCommand_CheckedChanged);
            // 
            // radioButtonURL
            // 
            this.radioButtonURL.AutoSize = true;
            this.radioButtonURL.Location = new System.Drawing.Point(259, 14);
            this.radioButtonURL.Name = "radioButtonURL";
            this.radioButtonURL.Size = new System.Drawing.Size(88, 17);
            this.radioButtonURL.TabIndex = 3;
            this.radioButtonURL.Text = "Browser URL";
            this.radioButtonURL.UseVisualStyleBackColor = true;
            this.radioButtonURL.CheckedChanged += new System.EventHandler(this.radioButtonURL_CheckedChanged);
            // 
            // radioButtonPELTELINApplication
            // 
            this.radioButtonPELTELINApplication.AutoSize = true;
            this.radioButtonPELTELINApplication.Location = new System.Drawing.Point(128, 14);
            this.radioButtonPELTELINApplication.Name = "radioButtonPELTELINApplication";
            this.radioButtonPELTELINApplication.Size = new System.Drawing.Size(109, 17);
            this.radioButtonPELTELINApplication.TabIndex = 2;
            this.radioButtonPELTELINApplication.Text = "PELTELIN Application";
            this.radioButtonPELTELINApplication.UseVisualStyleBackColor = true;
            this.radioButtonPELTELINApplication.CheckedChanged += new System.EventHandler(this.radioButtonPELTELINApplication_CheckedChanged);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(63, 52);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(61, 13);
            this.label8.TabIndex = 15;
            this.label8.Text = "Button Size";
            // 
            // btnSelectButtonHelpSource
            // 
            this.btnSelectButtonHelpSource.Location = new System.Drawing.Point(434, 211);
            this.btnSelectButtonHelpSource.Name = "btnSelectButtonHelpSource";
            this.btnSelectButtonHelpSource.Size = new System.Drawing.Size(24, 23);
            this.btnSelectButtonHelpSource.TabIndex = 10;
            this.btnSelectButtonHelpSource.Text = "...";
            this.btnSelectButtonHelpSource.UseVisualStyleBackColor = true;
            this.btnSelectButtonHelpSource.Click += new System.EventHandler(this.btnSelectButtonHelpSource_Click);
            // 
            // txtButtonOrientation
            // 
            this.txtButtonOrientation.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "Orientation", true));
            this.txtButtonOrientation.Enabled = false;
            this.txtButtonOrientation.Location = new System.Drawing.Point(333, 49);
            this.txtButtonOrientation.Name = "txtButtonOrientation";
            this.txtButtonOrientation.ReadOnly = true;
            this.txtButtonOrientation.ShortcutsEnabled = false;
            this.txtButtonOrientation.Size = new System.Drawing.Size(125, 20);
            this.txtButtonOrientation.TabIndex = 12;
            this.txtButtonOrientation.TabStop = false;
            // 
            // txtButtonSize
            // 
            this.txtButtonSize.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceButtonData, "Size", true));
            this.txtButtonSize.Enabled = false;
            this.txtButtonSize.Location = new System.Drawing.Point(130, 49);
            this.txtButtonSize.Name = "txtButtonSize";
            this.txtButtonSize.ReadOnly = true;
            this.txtButtonSize.Size = new System.Drawing.Size(125, 20);
            this.txtButtonSize.TabIndex = 14;
            this.txtButtonSize.TabStop = false;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(269, 52);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(58, 13);
            this.label7.TabIndex = 13;
            this.label7.Text = "Orientation";
            // 
            // pictureBoxButton
            //
            this.pictureBoxButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pictureBoxButton.Location = new System.Drawing.Point(6, 19);
            this.pictureBoxButton.Name = "pictureBoxButton";
            this.pictureBoxButton.Size = new System.Drawing.Size(50, 50);
            this.pictureBoxButton.TabIndex = 17;
            this.pictureBoxButton.TabStop = false;
            // 
            // btnSelectButtonLargeImage
            //
            this.btnSelectButtonLargeImage.Location = new System.Drawing.Point(434, 182);
            this.btnSelectButtonLargeImage.Name = "btnSelectButtonLargeImage";
            this.btnSelectButtonLargeImage.Size = new System.Drawing.Size(24, 23);
            this.btnSelectButtonLargeImage.TabIndex = 8;
            this.btnSelectButtonLargeImage.Text = "...";
            this.btnSelectButtonLargeImage.UseVisualStyleBackColor = true;
            this.btnSelectButtonLargeImage.Click += new System.EventHandler(this.btnSelectButtonLargeImage_Click);
            // 
            // btnSelectButtonImage
            //
            this.btnSelectButtonImage.Location = new System.Drawing.Point(434, 153);
            this.btnSelectButtonImage.Name = "btnSelectButtonImage";
            this.btnSelectButtonImage.Size = new System.Drawing.Size(24, 23);
            this.btnSelectButtonImage.TabIndex = 6;
            this.btnSelectButtonImage.Text = "...";
            this.btnSelectButtonImage.UseVisualStyleBackColor = true;
            this.btnSelectButtonImage.Click += new System.EventHandler(this.btnSelectButtonImage_Click);
            // 
            // openFileDialogImage
            //
            this.openFileDialogImage.Filter = "BitMap Files|*.bmp";
            this.openFileDialogImage.Title = "Please select BitMap image file for button icon.";
            // 
            // openFileDialogLargeImage
            //
            this.openFileDialogLargeImage.Filter = "BitMap Files|*.bmp";
            this.openFileDialogLargeImage.Title = "Please select BitMap image file for button icon.";
            // 
            // openFileDialogHelpSource
            //
            this.openFileDialogHelpSource.Filter = "HTML Files|*.html";
            this.openFileDialogHelpSource.Title = "Please select HTML help file.";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(57, 74);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(44, 13);
            this.label12.TabIndex = 7;
            this.label12.Text = "Content";
            //
            // txtToolTipContent
            //
            this.txtToolTipContent.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceToolTipData, "Content", true));
            this.txtToolTipContent.Location = new System.Drawing.Point(107, 71);
            this.txtToolTipContent.Multiline = true;
            this.txtToolTipContent.Name = "txtToolTipContent";
            this.txtToolTipContent.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtToolTipContent.Size = new System.Drawing.Size(351, 100);
            this.txtToolTipContent.TabIndex = 1;
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(23, 48);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(78, 13);
            this.label11.TabIndex = 5;
            this.label11.Text = "Command Text";
            // 
            // txtToolTipCommandText
            //
            this.txtToolTipCommandText.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceToolTipData, "Command", true));
            this.txtToolTipCommandText.Location = new System.Drawing.Point(107, 45);
            this.txtToolTipCommandText.Name = "txtToolTipCommandText";
            this.txtToolTipCommandText.Size = new System.Drawing.Size(351, 20);
            this.txtToolTipCommandText.TabIndex = 0;
            // 
            // txtToolTipExpandedContent
            //
            this.txtToolTipExpandedContent.BackColor = System.Drawing.SystemColors.Window;
            this.txtToolTipExpandedContent.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceToolTipData, "ExpandedContent", true));
            this.txtToolTipExpandedContent.Location = new System.Drawing.Point(107, 177);
            this.txtToolTipExpandedContent.Multiline = true;
            this.txtToolTipExpandedContent.Name = "txtToolTipExpandedContent";
            this.txtToolTipExpandedContent.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtToolTipExpandedContent.Size = new System.Drawing.Size(351, 179);
            this.txtToolTipExpandedContent.TabIndex = 2;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(6, 180);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(95, 13);
            this.label17.TabIndex = 27;
            this.label17.Text = "Expanded Content";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label4);
            this.groupBox2.Controls.Add(this.txtToolTipTitle);
            this.groupBox2.Controls.Add(this.label17);
            this.groupBox2.Controls.Add(this.txtToolTipExpandedContent);
            this.groupBox2.Controls.Add(this.txtToolTipCommandText);
            this.groupBox2.Controls.Add(this.label11);
            this.groupBox2.Controls.Add(this.txtToolTipContent);
            this.groupBox2.Controls.Add(this.label12);
            this.groupBox2.Location = new System.Drawing.Point(12, 291);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(464, 362);
            this.groupBox2.TabIndex = 1;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Tool Tip Data";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(318, 663);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // txtToolTipTitle
            //
            this.txtToolTipTitle.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSourceToolTipData, "Title", true));
            this.txtToolTipTitle.Location = new System.Drawing.Point(107, 19);
            this.txtToolTipTitle.Name = "txtToolTipTitle";
            this.txtToolTipTitle.Size = new System.Drawing.Size(351, 20);
            this.txtToolTipTitle.TabIndex = 0;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(66, 22);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(27, 13);
            this.label4.TabIndex = 28;
            this.label4.Text = "Title";
            // 
            // bindingSourceToolTipData
            // 
            this.bindingSourceToolTipData.DataSource = typeof(TalleRio.Data_Classes.ToolTipData);
            // 
            // ButtonForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(486, 698);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnOk);
            this.Name = "ButtonForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Ribbon Button";
            this.Load += new System.EventHandler(this.ButtonForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceButtonData)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.groupBoxCommandType.ResumeLayout(false);
            this.groupBoxCommandType.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxButton)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceToolTipData)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
