/*
 * Builds a resizable, read-only help window whose text comes from an embedded RTF resource chosen
 * by the caller. The window's caption comes from the title argument.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace BRIVABEX
{
    /// <summary>
    /// The navigator's and border definition dialog's help window (declared nowhere; written from their calls): the
    /// embedded rich-text document the resource name gives, under the given title; Close closes it.
    /// </summary>
    internal class HelpDialog : Form
    {
        private Application App;
        internal RichTextBox rtbHelp;
        internal Button btnClose;

        internal HelpDialog(Application app, string resource_name, string title)
        {
            App = app;
            rtbHelp = new RichTextBox();
            btnClose = new Button();
            SuspendLayout();
            // Anchored on all four sides, the text box grows with the window, while the Close
            // button stays at the bottom-right corner.
            rtbHelp.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            rtbHelp.Location = new Point(8, 8);
            rtbHelp.Size = new Size(464, 300);
            rtbHelp.ReadOnly = true;
            rtbHelp.Name = "rtbHelp";
            // If no resource has the given name, GetManifestResourceStream returns null, and the
            // window opens with an empty text box instead of failing.
            using (Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resource_name))
            {
                if (stream != null)
                    using (StreamReader reader = new StreamReader(stream)) rtbHelp.Rtf = reader.ReadToEnd();
            }
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.Location = new Point(397, 316);
            btnClose.Size = new Size(75, 26);
            btnClose.Name = "btnClose";
            btnClose.Text = "&Close";
            btnClose.Click += new EventHandler(btnClose_Click);
            ClientSize = new Size(480, 350);
            Controls.Add(rtbHelp);
            Controls.Add(btnClose);
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "HelpDialog";
            Text = title;
            // This call closes the SuspendLayout pair begun above, so layout runs once after all
            // controls are set up.
            ResumeLayout(false);
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
