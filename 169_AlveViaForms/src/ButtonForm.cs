/*
 * Edits one ribbon button's ButtonData and its nested ToolTipData in place, through a dialog. The
 * constructor stores the data object and the name of the calling grid, and then builds the
 * controls. Those controls are bound to two BindingSources that start out typed to the data
 * classes. On Load, the sources are pointed at the real objects, and the grid name decides which
 * image field can be edited. The radio button matching CommandType is then checked, and any stored
 * images are previewed. Radio and file-picker handlers write straight into the same shared object,
 * while OK and Cancel only close the form and return the DialogResult their buttons carry.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Globalization;
using PELTELIN.CADD.Civil3D;
using PELTELIN.BRIRINIX.Autodesk.AlveVia.Forms;
using ElviRio.Data_Classes;


namespace AlveVia.Forms
{
    public class ButtonForm : Form
    {
        /// <summary>
        /// Paths below are joined by plain concatenation, so AppsDirectory has to end with a path
        /// separator for them to resolve.
        /// </summary>
        static readonly string AppsDirectory = PELTELINAutoCADEnvironment.AppsDirectory;
        static readonly string HelpDirectory = AppsDirectory + @"Support\Help\";
        static readonly string ImageDirectory = AppsDirectory + @"ElviRio\Images\";
        /// <summary>
        /// The caller's object, edited directly by bindings and handlers; no copy is taken.
        /// </summary>
        readonly ButtonData _buttonData;
        /// <summary>
        /// Compared only against "dataGridViewPanelButtons" to choose between the small and large
        /// image fields.
        /// </summary>
        readonly string _datGridViewName;

        public ButtonForm(string dataGridViewName, ButtonData buttonData)
        {
            _datGridViewName = dataGridViewName;
            _buttonData = buttonData;
            InitializeComponent();
        }

        #region Methods

        private void ButtonForm_Load(object sender, EventArgs e)
        {
            //setup the form
            BindDataSources();
            InitializeFormControls();
            // Any other value, null included, checks the Command radio. That fires its
            // CheckedChanged handler, so a null CommandType becomes "Command" as soon as the form
            // loads.
            if (_buttonData.CommandType == "Application")
            {
                radioButtonPELTELINApplication.Checked = true;
            }
            else if (_buttonData.CommandType == "URL")
            {
                radioButtonURL.Checked = true;
            }
            else
            {
                radioButtonCommand.Checked = true;
            }
            if (!string.IsNullOrWhiteSpace(_buttonData.Image))
            {
                DisplayButtonImagePreview(_buttonData.Image);
            }
            // When both images are set, the large one is previewed last and replaces the small
            // preview in the single picture box.
            if (!string.IsNullOrWhiteSpace(_buttonData.LargeImage))
            {
                DisplayButtonImagePreview(_buttonData.LargeImage);
            }
        }

        private void BindDataSources()
        {
            // Must run in Load, after InitializeComponent, because the designer set these sources
            // to types; here they are switched to the live instances so the bound text boxes show
            // the data.
            bindingSourceButtonData.DataSource = _buttonData;
            bindingSourceToolTipData.DataSource = _buttonData.ToolTipData;
        }

        private void InitializeFormControls()
        {
            // Buttons from the panel grid edit only the large image, and all others edit only the
            // small image; the picked files still share one preview box.
            if (_datGridViewName == "dataGridViewPanelButtons")
            {
                txtButtonImage.Enabled = false;
                btnSelectButtonImage.Enabled = false;
                txtButtonLargeImage.Enabled = true;
                btnSelectButtonLargeImage.Enabled = true;
            }
            else
            {
                txtButtonLargeImage.Enabled = false;
                btnSelectButtonLargeImage.Enabled = false;
                txtButtonImage.Enabled = true;
                btnSelectButtonImage.Enabled = true;
            }
        }

        private void DisplayButtonImagePreview(string buttonImageFile)
        {
            try
            {
                // The stored value is only a file name, so it is resolved against ImageDirectory;
                // for example, "icon.bmp" loads from AppsDirectory plus ElviRio\Images\icon.bmp.
                var buttonBitMap = new Bitmap(ImageDirectory + buttonImageFile);
                pictureBoxButton.SizeMode = PictureBoxSizeMode.StretchImage;
                pictureBoxButton.Image = buttonBitMap;
            }
            catch (Exception ex)
            {
                // A missing or unreadable file only shows this message, and the previous preview
                // stays on screen.
                MessageBox.Show("Error: Unable to Find or Display Image!\n\nFile Name: " + ImageDirectory +
                                buttonImageFile + "\n\nError Message: " + ex.Message, @"Display Button Image Preview",
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion

        #region EventHandlers

        private void radioButtonCommand_CheckedChanged(object sender, EventArgs e)
        {
            // CheckedChanged fires both for the radio that gains the check and for the one that
            // loses it, so only the newly checked radio writes its type.
            if (((RadioButton)sender).Checked)
            {
                _buttonData.CommandType = "Command";
            }
        }

        private void radioButtonPELTELINApplication_CheckedChanged(object sender, EventArgs e)
        {
            if (((RadioButton)sender).Checked)
            {
                _buttonData.CommandType = "Application";
            }
        }

        private void radioButtonURL_CheckedChanged(object sender, EventArgs e)
        {
            if (((RadioButton)sender).Checked)
            {
                _buttonData.CommandType = "URL";
            }
        }

        private void btnTestButtonHelp_Click(object sender, EventArgs e)
        {
            if (!string.IsNullOrWhiteSpace(txtButtonHelpSource.Text))
            {
                string helpFileName;
                // The prefix test ignores case, so "HTTPS:" counts as a web address. Anything
                // else, such as "guide.html", is treated as a file name under HelpDirectory.
                if (txtButtonHelpSource.Text.StartsWith("http:", true, CultureInfo.CurrentCulture) ||
                    txtButtonHelpSource.Text.StartsWith("https:", true, CultureInfo.CurrentCulture))
                {
                    helpFileName = txtButtonHelpSource.Text;
                }
                else
                {
                    helpFileName = HelpDirectory + txtButtonHelpSource.Text;
                }
                var helpForm = new HelpPreviewForm(helpFileName);
                helpForm.ShowDialog();
            }
        }

        private void btnSelectButtonImage_Click(object sender, EventArgs e)
        {
            openFileDialogImage.InitialDirectory = ImageDirectory;
            if (openFileDialogImage.ShowDialog() == DialogResult.OK)
            {
                // SafeFileName holds the name without its folder, so a file picked outside
                // ImageDirectory is still looked up in ImageDirectory for the preview.
                string fileName = openFileDialogImage.SafeFileName;
                txtButtonImage.Text = fileName;
                // Written to the object as well as the bound text box, so the data holds the name
                // even before the text box is validated.
                _buttonData.Image = fileName;
                DisplayButtonImagePreview(fileName);
            }
        }

        private void btnSelectButtonLargeImage_Click(object sender, EventArgs e)
        {
            openFileDialogLargeImage.InitialDirectory = ImageDirectory;
            if (openFileDialogLargeImage.ShowDialog() == DialogResult.OK)
            {
                string fileName = openFileDialogLargeImage.SafeFileName;
                txtButtonLargeImage.Text = fileName;
                _buttonData.LargeImage = fileName;
                DisplayButtonImagePreview(fileName);
            }
        }

        private void btnSelectButtonHelpSource_Click(object sender, EventArgs e)
        {
            openFileDialogHelpSource.InitialDirectory = HelpDirectory;
            if (openFileDialogHelpSource.ShowDialog() == DialogResult.OK)
            {
                var fileName = openFileDialogHelpSource.SafeFileName;
                txtButtonHelpSource.Text = fileName;
                // As with images, only the bare name is kept, and the Test Help button later
                // prefixes it with HelpDirectory.
                _buttonData.HelpSource = fileName;
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // The DialogResult of Cancel comes from the button's DialogResult property set in
            // InitializeComponent; this handler only closes.
            Close();
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            // Returns OK through the button's DialogResult. Edits have already been written to the
            // shared object, so nothing is committed here.
            Close();
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components owns both BindingSources, so disposing it releases them with the form.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private IContainer components;
        private TextBox txtButtonText;
        private BindingSource bindingSourceButtonData;
        private Label label1;
        private Label label2;
        private TextBox txtButtonCommand;
        private Label label3;
        private TextBox txtButtonHelpSource;
        private Label label5;
        private TextBox txtButtonImage;
        private Label label6;
        private TextBox txtButtonLargeImage;
        private Button btnOk;
        private GroupBox groupBox1;
        private PictureBox pictureBoxButton;
        private OpenFileDialog openFileDialogImage;
        private OpenFileDialog openFileDialogLargeImage;
        private Button btnSelectButtonHelpSource;
        private OpenFileDialog openFileDialogHelpSource;
        private Button btnSelectButtonLargeImage;
        private Button btnSelectButtonImage;
        private BindingSource bindingSourceToolTipData;
        private Label label12;
        private TextBox txtToolTipContent;
        private Label label11;
        private TextBox txtToolTipCommandText;
        private TextBox txtToolTipExpandedContent;
        private Label label17;
        private GroupBox groupBox2;
        private Button btnTestButtonHelp;
        private Button btnCancel;
        private Label label18;
        private GroupBox groupBoxCommandType;
        private RadioButton radioButtonCommand;
        private RadioButton radioButtonURL;
        private RadioButton radioButtonPELTELINApplication;
        private Label label8;
        private TextBox txtButtonOrientation;
        private TextBox txtButtonSize;
        private Label label7;
        private Label label4;
        private TextBox txtToolTipTitle;


        /// <summary>
        /// Each Binding names a property of ButtonData or ToolTipData as a string, so renaming one
        /// of those properties breaks the binding at run time, not at compile time. The Size and
        /// Orientation boxes are disabled and read-only, so they only display values.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            txtButtonText = new TextBox();
            label1 = new Label();
            label2 = new Label();
            txtButtonCommand = new TextBox();
            label3 = new Label();
            txtButtonHelpSource = new TextBox();
            label5 = new Label();
            txtButtonImage = new TextBox();
            label6 = new Label();
            txtButtonLargeImage = new TextBox();
            btnOk = new Button();
            groupBox1 = new GroupBox();
            label18 = new Label();
            btnTestButtonHelp = new Button();
            groupBoxCommandType = new GroupBox();
            radioButtonCommand = new RadioButton();
            radioButtonURL = new RadioButton();
            radioButtonPELTELINApplication = new RadioButton();
            label8 = new Label();
            btnSelectButtonHelpSource = new Button();
            txtButtonOrientation = new TextBox();
            txtButtonSize = new TextBox();
            label7 = new Label();
            pictureBoxButton = new PictureBox();
            btnSelectButtonLargeImage = new Button();
            btnSelectButtonImage = new Button();
            openFileDialogImage = new OpenFileDialog();
            openFileDialogLargeImage = new OpenFileDialog();
            openFileDialogHelpSource = new OpenFileDialog();
            label12 = new Label();
            txtToolTipContent = new TextBox();
            label11 = new Label();
            txtToolTipCommandText = new TextBox();
            txtToolTipExpandedContent = new TextBox();
            label17 = new Label();
            groupBox2 = new GroupBox();
            btnCancel = new Button();
            txtToolTipTitle = new TextBox();
            label4 = new Label();
            bindingSourceToolTipData = new BindingSource(components);
            bindingSourceButtonData = new BindingSource(components);
            groupBox1.SuspendLayout();
            groupBoxCommandType.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(pictureBoxButton)).BeginInit();
            groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceToolTipData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceButtonData)).BeginInit();
            SuspendLayout();
            // 
            // txtButtonText
            // 
            txtButtonText.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "Text", true));
            txtButtonText.Location = new Point(130, 19);
            txtButtonText.Name = "txtButtonText";
            txtButtonText.Size = new Size(328, 20);
            txtButtonText.TabIndex = 0;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.Location = new Point(62, 22);
            label1.Name = "label1";
            label1.Size = new Size(62, 13);
            label1.TabIndex = 1;
            label1.Text = "Button Text";
            // 
            // label2
            // 
            label2.AutoSize = true;
            label2.Location = new Point(47, 129);
            label2.Name = "label2";
            label2.Size = new Size(54, 13);
            label2.TabIndex = 3;
            label2.Text = "Command";
            // 
            // txtButtonCommand
            // 
            txtButtonCommand.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "CommandParameter", true));
            txtButtonCommand.Location = new Point(107, 126);
            txtButtonCommand.Name = "txtButtonCommand";
            txtButtonCommand.Size = new Size(351, 20);
            txtButtonCommand.TabIndex = 4;
            // 
            // label3
            // 
            label3.AutoSize = true;
            label3.Location = new Point(35, 216);
            label3.Name = "label3";
            label3.Size = new Size(66, 13);
            label3.TabIndex = 5;
            label3.Text = "Help Source";
            // 
            // txtButtonHelpSource
            // 
            txtButtonHelpSource.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "HelpSource", true));
            txtButtonHelpSource.Location = new Point(107, 213);
            txtButtonHelpSource.Name = "txtButtonHelpSource";
            txtButtonHelpSource.Size = new Size(321, 20);
            txtButtonHelpSource.TabIndex = 9;
            // 
            // label5
            // 
            label5.AutoSize = true;
            label5.Location = new Point(46, 158);
            label5.Name = "label5";
            label5.Size = new Size(55, 13);
            label5.TabIndex = 9;
            label5.Text = "Image File";
            // 
            // txtButtonImage
            // 
            txtButtonImage.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "Image", true));
            txtButtonImage.Location = new Point(107, 155);
            txtButtonImage.Name = "txtButtonImage";
            txtButtonImage.Size = new Size(321, 20);
            txtButtonImage.TabIndex = 5;
            // 
            // label6
            // 
            label6.AutoSize = true;
            label6.Location = new Point(35, 187);
            label6.Name = "label6";
            label6.Size = new Size(66, 13);
            label6.TabIndex = 11;
            label6.Text = "Large Image";
            // 
            // txtButtonLargeImage
            // 
            txtButtonLargeImage.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "LargeImage", true));
            txtButtonLargeImage.Location = new Point(107, 184);
            txtButtonLargeImage.Name = "txtButtonLargeImage";
            txtButtonLargeImage.Size = new Size(321, 20);
            txtButtonLargeImage.TabIndex = 7;
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOk.DialogResult = DialogResult.OK;
            btnOk.Location = new Point(399, 663);
            btnOk.Name = "btnOk";
            btnOk.Size = new Size(75, 23);
            btnOk.TabIndex = 3;
            btnOk.Text = "OK";
            btnOk.UseVisualStyleBackColor = true;
            btnOk.Click += btnOk_Click;
            // 
            // groupBox1
            // 
            groupBox1.Controls.Add(label18);
            groupBox1.Controls.Add(btnTestButtonHelp);
            groupBox1.Controls.Add(groupBoxCommandType);
            groupBox1.Controls.Add(label8);
            groupBox1.Controls.Add(btnSelectButtonHelpSource);
            groupBox1.Controls.Add(txtButtonOrientation);
            groupBox1.Controls.Add(txtButtonText);
            groupBox1.Controls.Add(txtButtonSize);
            groupBox1.Controls.Add(label7);
            groupBox1.Controls.Add(pictureBoxButton);
            groupBox1.Controls.Add(btnSelectButtonLargeImage);
            groupBox1.Controls.Add(label1);
            groupBox1.Controls.Add(btnSelectButtonImage);
            groupBox1.Controls.Add(label3);
            groupBox1.Controls.Add(txtButtonCommand);
            groupBox1.Controls.Add(txtButtonHelpSource);
            groupBox1.Controls.Add(label2);
            groupBox1.Controls.Add(txtButtonImage);
            groupBox1.Controls.Add(label5);
            groupBox1.Controls.Add(txtButtonLargeImage);
            groupBox1.Controls.Add(label6);
            groupBox1.Location = new Point(12, 12);
            groupBox1.Name = "groupBox1";
            groupBox1.Size = new Size(464, 273);
            groupBox1.TabIndex = 0;
            groupBox1.TabStop = false;
            groupBox1.Text = "Button Data";
            // 
            // label18
            // 
            label18.AutoSize = true;
            label18.Location = new Point(20, 91);
            label18.Name = "label18";
            label18.Size = new Size(81, 13);
            label18.TabIndex = 22;
            label18.Text = "Command Type";
            // 
            // btnTestButtonHelp
            // 
            btnTestButtonHelp.Location = new Point(107, 239);
            btnTestButtonHelp.Name = "btnTestButtonHelp";
            btnTestButtonHelp.Size = new Size(100, 23);
            btnTestButtonHelp.TabIndex = 11;
            btnTestButtonHelp.Text = "Test Help Link";
            btnTestButtonHelp.UseVisualStyleBackColor = true;
            btnTestButtonHelp.Click += btnTestButtonHelp_Click;
            // 
            // groupBoxCommandType
            // 
            groupBoxCommandType.BackgroundImageLayout = ImageLayout.None;
            groupBoxCommandType.Controls.Add(radioButtonCommand);
            groupBoxCommandType.Controls.Add(radioButtonURL);
            groupBoxCommandType.Controls.Add(radioButtonPELTELINApplication);
            groupBoxCommandType.Location = new Point(107, 75);
            groupBoxCommandType.Name = "groupBoxCommandType";
            groupBoxCommandType.Size = new Size(351, 40);
            groupBoxCommandType.TabIndex = 21;
            groupBoxCommandType.TabStop = false;
            // 
            // radioButtonCommand
            // 
            radioButtonCommand.AutoSize = true;
            radioButtonCommand.Location = new Point(11, 14);
            radioButtonCommand.Name = "radioButtonCommand";
            radioButtonCommand.Size = new Size(95, 17);
            radioButtonCommand.TabIndex = 1;
            radioButtonCommand.Text = "Command Line";
            radioButtonCommand.UseVisualStyleBackColor = true;
            radioButtonCommand.CheckedChanged += radioButtonCommand_CheckedChanged;
            // 
            // radioButtonURL
            // 
            radioButtonURL.AutoSize = true;
            radioButtonURL.Location = new Point(259, 14);
            radioButtonURL.Name = "radioButtonURL";
            radioButtonURL.Size = new Size(88, 17);
            radioButtonURL.TabIndex = 3;
            radioButtonURL.Text = "Browser URL";
            radioButtonURL.UseVisualStyleBackColor = true;
            radioButtonURL.CheckedChanged += radioButtonURL_CheckedChanged;
            // 
            // radioButtonPELTELINApplication
            // 
            radioButtonPELTELINApplication.AutoSize = true;
            radioButtonPELTELINApplication.Location = new Point(128, 14);
            radioButtonPELTELINApplication.Name = "radioButtonPELTELINApplication";
            radioButtonPELTELINApplication.Size = new Size(109, 17);
            radioButtonPELTELINApplication.TabIndex = 2;
            radioButtonPELTELINApplication.Text = "PELTELIN Application";
            radioButtonPELTELINApplication.UseVisualStyleBackColor = true;
            radioButtonPELTELINApplication.CheckedChanged += radioButtonPELTELINApplication_CheckedChanged;
            // 
            // label8
            // 
            label8.AutoSize = true;
            label8.Location = new Point(63, 52);
            label8.Name = "label8";
            label8.Size = new Size(61, 13);
            label8.TabIndex = 15;
            label8.Text = "Button Size";
            // 
            // btnSelectButtonHelpSource
            // 
            btnSelectButtonHelpSource.Location = new Point(434, 211);
            btnSelectButtonHelpSource.Name = "btnSelectButtonHelpSource";
            btnSelectButtonHelpSource.Size = new Size(24, 23);
            btnSelectButtonHelpSource.TabIndex = 10;
            btnSelectButtonHelpSource.Text = "...";
            btnSelectButtonHelpSource.UseVisualStyleBackColor = true;
            btnSelectButtonHelpSource.Click += btnSelectButtonHelpSource_Click;
            // 
            // txtButtonOrientation
            // 
            txtButtonOrientation.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "Orientation", true));
            txtButtonOrientation.Enabled = false;
            txtButtonOrientation.Location = new Point(333, 49);
            txtButtonOrientation.Name = "txtButtonOrientation";
            txtButtonOrientation.ReadOnly = true;
            txtButtonOrientation.ShortcutsEnabled = false;
            txtButtonOrientation.Size = new Size(125, 20);
            txtButtonOrientation.TabIndex = 12;
            txtButtonOrientation.TabStop = false;
            // 
            // txtButtonSize
            // 
            txtButtonSize.DataBindings.Add(new Binding("Text", bindingSourceButtonData, "Size", true));
            txtButtonSize.Enabled = false;
            txtButtonSize.Location = new Point(130, 49);
            txtButtonSize.Name = "txtButtonSize";
            txtButtonSize.ReadOnly = true;
            txtButtonSize.Size = new Size(125, 20);
            txtButtonSize.TabIndex = 14;
            txtButtonSize.TabStop = false;
            // 
            // label7
            // 
            label7.AutoSize = true;
            label7.Location = new Point(269, 52);
            label7.Name = "label7";
            label7.Size = new Size(58, 13);
            label7.TabIndex = 13;
            label7.Text = "Orientation";
            // 
            // pictureBoxButton
            // 
            pictureBoxButton.BorderStyle = BorderStyle.FixedSingle;
            pictureBoxButton.Location = new Point(6, 19);
            pictureBoxButton.Name = "pictureBoxButton";
            pictureBoxButton.Size = new Size(50, 50);
            pictureBoxButton.TabIndex = 17;
            pictureBoxButton.TabStop = false;
            // 
            // btnSelectButtonLargeImage
            // 
            btnSelectButtonLargeImage.Location = new Point(434, 182);
            btnSelectButtonLargeImage.Name = "btnSelectButtonLargeImage";
            btnSelectButtonLargeImage.Size = new Size(24, 23);
            btnSelectButtonLargeImage.TabIndex = 8;
            btnSelectButtonLargeImage.Text = "...";
            btnSelectButtonLargeImage.UseVisualStyleBackColor = true;
            btnSelectButtonLargeImage.Click += btnSelectButtonLargeImage_Click;
            // 
            // btnSelectButtonImage
            // 
            btnSelectButtonImage.Location = new Point(434, 153);
            btnSelectButtonImage.Name = "btnSelectButtonImage";
            btnSelectButtonImage.Size = new Size(24, 23);
            btnSelectButtonImage.TabIndex = 6;
            btnSelectButtonImage.Text = "...";
            btnSelectButtonImage.UseVisualStyleBackColor = true;
            btnSelectButtonImage.Click += btnSelectButtonImage_Click;
            // 
            // openFileDialogImage
            // 
            openFileDialogImage.Filter = "BitMap Files|*.bmp";
            openFileDialogImage.Title = "Please select BitMap image file for button icon.";
            // 
            // openFileDialogLargeImage
            // 
            openFileDialogLargeImage.Filter = "BitMap Files|*.bmp";
            openFileDialogLargeImage.Title = "Please select BitMap image file for button icon.";
            // 
            // openFileDialogHelpSource
            // 
            openFileDialogHelpSource.Filter = "HTML Files|*.html";
            openFileDialogHelpSource.Title = "Please select HTML help file.";
            // 
            // label12
            // 
            label12.AutoSize = true;
            label12.Location = new Point(57, 74);
            label12.Name = "label12";
            label12.Size = new Size(44, 13);
            label12.TabIndex = 7;
            label12.Text = "Content";
            // 
            // txtToolTipContent
            // 
            txtToolTipContent.DataBindings.Add(new Binding("Text", bindingSourceToolTipData, "Content", true));
            txtToolTipContent.Location = new Point(107, 71);
            txtToolTipContent.Multiline = true;
            txtToolTipContent.Name = "txtToolTipContent";
            txtToolTipContent.ScrollBars = ScrollBars.Both;
            txtToolTipContent.Size = new Size(351, 100);
            txtToolTipContent.TabIndex = 1;
            // 
            // label11
            // 
            label11.AutoSize = true;
            label11.Location = new Point(23, 48);
            label11.Name = "label11";
            label11.Size = new Size(78, 13);
            label11.TabIndex = 5;
            label11.Text = "Command Text";
            // 
            // txtToolTipCommandText
            // 
            txtToolTipCommandText.DataBindings.Add(new Binding("Text", bindingSourceToolTipData, "Command", true));
            txtToolTipCommandText.Location = new Point(107, 45);
            txtToolTipCommandText.Name = "txtToolTipCommandText";
            txtToolTipCommandText.Size = new Size(351, 20);
            txtToolTipCommandText.TabIndex = 0;
            // 
            // txtToolTipExpandedContent
            // 
            txtToolTipExpandedContent.BackColor = SystemColors.Window;
            txtToolTipExpandedContent.DataBindings.Add(new Binding("Text", bindingSourceToolTipData, "ExpandedContent", true));
            txtToolTipExpandedContent.Location = new Point(107, 177);
            txtToolTipExpandedContent.Multiline = true;
            txtToolTipExpandedContent.Name = "txtToolTipExpandedContent";
            txtToolTipExpandedContent.ScrollBars = ScrollBars.Both;
            txtToolTipExpandedContent.Size = new Size(351, 179);
            txtToolTipExpandedContent.TabIndex = 2;
            // 
            // label17
            // 
            label17.AutoSize = true;
            label17.Location = new Point(6, 180);
            label17.Name = "label17";
            label17.Size = new Size(95, 13);
            label17.TabIndex = 27;
            label17.Text = "Expanded Content";
            // 
            // groupBox2
            // 
            groupBox2.Controls.Add(label4);
            groupBox2.Controls.Add(txtToolTipTitle);
            groupBox2.Controls.Add(label17);
            groupBox2.Controls.Add(txtToolTipExpandedContent);
            groupBox2.Controls.Add(txtToolTipCommandText);
            groupBox2.Controls.Add(label11);
            groupBox2.Controls.Add(txtToolTipContent);
            groupBox2.Controls.Add(label12);
            groupBox2.Location = new Point(12, 291);
            groupBox2.Name = "groupBox2";
            groupBox2.Size = new Size(464, 362);
            groupBox2.TabIndex = 1;
            groupBox2.TabStop = false;
            groupBox2.Text = "Tool Tip Data";
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(318, 663);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(75, 23);
            btnCancel.TabIndex = 2;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += btnCancel_Click;
            // 
            // txtToolTipTitle
            // 
            txtToolTipTitle.DataBindings.Add(new Binding("Text", bindingSourceToolTipData, "Title", true));
            txtToolTipTitle.Location = new Point(107, 19);
            txtToolTipTitle.Name = "txtToolTipTitle";
            txtToolTipTitle.Size = new Size(351, 20);
            txtToolTipTitle.TabIndex = 0;
            // 
            // label4
            // 
            label4.AutoSize = true;
            label4.Location = new Point(66, 22);
            label4.Name = "label4";
            label4.Size = new Size(27, 13);
            label4.TabIndex = 28;
            label4.Text = "Title";
            // 
            // bindingSourceToolTipData
            // 
            bindingSourceToolTipData.DataSource = typeof(ToolTipData);
            // 
            // bindingSourceButtonData
            // 
            bindingSourceButtonData.DataSource = typeof(ButtonData);
            // 
            // ButtonForm
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(486, 698);
            Controls.Add(btnCancel);
            Controls.Add(groupBox2);
            Controls.Add(groupBox1);
            Controls.Add(btnOk);
            Name = "ButtonForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Ribbon Button";
            Load += ButtonForm_Load;
            groupBox1.ResumeLayout(false);
            groupBox1.PerformLayout();
            groupBoxCommandType.ResumeLayout(false);
            groupBoxCommandType.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(pictureBoxButton)).EndInit();
            groupBox2.ResumeLayout(false);
            groupBox2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceToolTipData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceButtonData)).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
