/*
 * A form that shows help content in a docked web browser. The string constructor turns its
 * argument into a relative or absolute Uri and navigates the browser to it. The parameterless
 * constructor leaves the browser empty.
 */
namespace ObreRo.Forms
{
    public partial class HelpPreviewForm : Form
    {
        public HelpPreviewForm()
        {
            InitializeComponent();
        }

        public HelpPreviewForm(string helpSourceStr)
        {
            InitializeComponent();

            // Display Input Help Source String
            DisplayHelpSource(helpSourceStr);
        }

        private void DisplayHelpSource(string helpSourceStr)
        {
            try
            {
                // Load the HelpSourceStr
                // Determine if HelpSourceStr is a file path, or web URL
                Uri uri = new Uri(helpSourceStr, UriKind.RelativeOrAbsolute);
                webBrowserHelpPreview.Navigate(uri);
            }
            catch (Exception ex)
            {
                // A bad Uri or a failed navigation is shown in a message box instead of being
                // thrown, so building the form still completes.
                MessageBox.Show("Invalid Help Source Location!\n\n" +
                    "Message: " + ex.Message, "Display Help Preview",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
            }
        }
    }
}
