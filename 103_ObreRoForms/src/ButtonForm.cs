/*
 * A dialog for editing one ribbon button's settings and its tool tip, writing every change
 * straight into the ButtonData object the caller passes in. On load, the designer's binding
 * sources are pointed at that object and its ToolTipData. The text boxes then edit those fields
 * through binding. The radio buttons and file pickers write CommandType, Image, LargeImage and
 * HelpSource directly. Image and help names are stored bare and resolved against the fixed
 * directories below, both when previewing and when testing the help link.
 */
using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using PELTELIN.CADD.Common;
using TalleRio.Data_Classes;

namespace ObreRo.Forms
{
    public partial class ButtonForm : Form
    {
        /// <summary>
        /// Held by reference, so the caller sees every edit made here, whichever button closes the
        /// form.
        /// </summary>
        private readonly ButtonData _buttonData;
        private readonly string _datGridViewName;

        //USE TO ALIGN 3 LOCATIONS AT A TIME
        private static readonly string AppsDirectory = PELTELIN2027C3DEnvironment.LocalDirectoryReg + @"\APPS\";
        /// <summary>
        /// Both paths end in a backslash, so a bare file name can be appended directly.
        /// </summary>
        private static readonly string HelpDirectory = AppsDirectory + @"Support\Help\";
        private static readonly string ImageDirectory = AppsDirectory + @"TalleRio\Images\";

        /// <summary>
        /// The grid name is kept only to choose which image field is editable on load.
        /// </summary>
        public ButtonForm(string dataGridViewName, ButtonData buttonData)
        {
            _datGridViewName = dataGridViewName;
            _buttonData = buttonData;
            InitializeComponent();
        }

        private void ButtonForm_Load(object sender, EventArgs e)
        {
            BindDataSources();
            InitializeFormControls();

            // Setting Checked fires that radio's CheckedChanged handler, which writes CommandType
            // back. Any value other than "Application" or "URL", including null, therefore ends up
            // as "Command".
            switch (_buttonData.CommandType)
            {
                case "Application":
                    radioButtonPELTELINApplication.Checked = true;
                    break;
                case "URL":
                    radioButtonURL.Checked = true;
                    break;
                default:
                    radioButtonCommand.Checked = true;
                    break;
            }

            if (!string.IsNullOrWhiteSpace(_buttonData.Image))
            {
                DisplayButtonImagePreview(_buttonData.Image);
            }

            // Both previews go to the same picture box, so when both names are set the large image
            // is the one left showing.
            if (!string.IsNullOrWhiteSpace(_buttonData.LargeImage))
            {
                DisplayButtonImagePreview(_buttonData.LargeImage);
            }
        }


        /// <summary>
        /// Must run before any control reads the data. Until then the binding sources hold only the
        /// type set in the designer.
        /// </summary>
        private void BindDataSources()
        {
            bindingSourceButtonData.DataSource = _buttonData;
            bindingSourceToolTipData.DataSource = _buttonData.ToolTipData;
        }

        /// <summary>
        /// For example, "dataGridViewPanelButtons" enables only the large-image box and picker. Any
        /// other name enables only the small-image ones.
        /// </summary>
        private void InitializeFormControls()
        {
            //DEPENDING ON THE NAME OF THE DGV, WE ALLOW THE USER TO SELECT CERTAIN IMGS
            if (_datGridViewName == "dataGridViewPanelButtons") //LARGE BUTTON
            {
                //DISABLE SMALL ONLY CONTROLS
                txtButtonImage.Enabled = false;
                btnSelectButtonImage.Enabled = false;

                //ENABLE LARGE ONLY CONTROLS
                txtButtonLargeImage.Enabled = true;
                btnSelectButtonLargeImage.Enabled = true;
            }
            else //ASSUME SMALL BUTTON
            {
                //DISABLE LARGE ONLY CONTROLS
                txtButtonLargeImage.Enabled = false;
                btnSelectButtonLargeImage.Enabled = false;

                //ENABLE SMALL ONLY CONTROLS
                txtButtonImage.Enabled = true;
                btnSelectButtonImage.Enabled = true;
            }
        }

        /// <summary>
        /// The file name is joined to ImageDirectory. A missing or unreadable file makes the Bitmap
        /// constructor throw, and the error is shown in a message box, leaving the previous preview
        /// in place.
        /// </summary>
        private void DisplayButtonImagePreview(string buttonImageFile)
        {
            try
            {
                var bitmapImage = new Bitmap(ImageDirectory + buttonImageFile);
                pictureBoxButton.SizeMode = PictureBoxSizeMode.StretchImage;
                pictureBoxButton.Image = bitmapImage;
            }
            catch (Exception ex)
            {
                MessageBox.Show(@"Error: Unable to Find or Display Image!" + "\n\nFile Name: " + ImageDirectory + buttonImageFile + "\n\nError Message: " + ex.Message,
                    @"Display Button Image Preview", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Switching radios fires this for both the button losing the check and the one gaining it.
        /// Only the newly checked one writes, so CommandType is set once.
        /// </summary>
        private void radioButtonCommand_CheckedChanged(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;

            if (radioButton.Checked)
            {
                _buttonData.CommandType = "Command";
            }
        }

        private void radioButtonPELTELINApplication_CheckedChanged(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;

            if (radioButton.Checked)
            {
                _buttonData.CommandType = "Application";
            }
        }

        private void radioButtonURL_CheckedChanged(object sender, EventArgs e)
        {
            var radioButton = (RadioButton)sender;

            if (radioButton.Checked)
            {
                _buttonData.CommandType = "URL";
            }
        }

        private void btnTestButtonHelp_Click(object sender, EventArgs e)
        {
            // An empty or whitespace entry does nothing.
            if (!string.IsNullOrWhiteSpace(txtButtonHelpSource.Text))
            {
                string helpFilePath;

                if (txtButtonHelpSource.Text.StartsWith("http:", true, CultureInfo.CurrentCulture) ||
                    txtButtonHelpSource.Text.StartsWith("https:", true, CultureInfo.CurrentCulture))
                {
                    helpFilePath = txtButtonHelpSource.Text;
                }
                else
                {
                    helpFilePath = HelpDirectory + txtButtonHelpSource.Text;
                }

                var helpForm = new HelpPreviewForm(helpFilePath);
                helpForm.ShowDialog();
            }
        }

        private void btnSelectButtonImage_Click(object sender, EventArgs e)
        {
            openFileDialogImage.InitialDirectory = ImageDirectory;

            var result = openFileDialogImage.ShowDialog();

            if (result == DialogResult.OK)
            {
                // SafeFileName drops the folder, so a file picked outside ImageDirectory is still
                // stored as a bare name and previewed from ImageDirectory.
                var imageFileName = openFileDialogImage.SafeFileName;
                txtButtonImage.Text = imageFileName;
                _buttonData.Image = imageFileName;

                DisplayButtonImagePreview(imageFileName);
            }
        }

        private void btnSelectButtonLargeImage_Click(object sender, EventArgs e)
        {
            openFileDialogLargeImage.InitialDirectory = ImageDirectory;

            var result = openFileDialogLargeImage.ShowDialog();

            if (result == DialogResult.OK)
            {
                var imageFileName = openFileDialogLargeImage.SafeFileName;
                txtButtonLargeImage.Text = imageFileName;
                _buttonData.LargeImage = imageFileName;

                DisplayButtonImagePreview(imageFileName);
            }
        }

        private void btnSelectButtonHelpSource_Click(object sender, EventArgs e)
        {
            openFileDialogHelpSource.InitialDirectory = HelpDirectory;

            var result = openFileDialogHelpSource.ShowDialog();

            if (result == DialogResult.OK)
            {
                // Stored without its folder and later resolved against HelpDirectory by the test
                // button.
                var helpFileName = openFileDialogHelpSource.SafeFileName;
                txtButtonHelpSource.Text = helpFileName;
                _buttonData.HelpSource = helpFileName;
            }
        }

        /// <summary>
        /// Both buttons only close the form. The DialogResult assigned in the designer tells the
        /// caller which was pressed.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
