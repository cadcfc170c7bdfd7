/*
 * A confirmation dialog for numbering the sheets. OK calls the application's ApplyAutoNumbers and
 * closes only if it returns true, while Cancel or Esc just close it. Activation and closing are
 * reported to the application through ChildFormActivated and ChildFormClosed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The Auto-numbering menu's Apply Auto-numbering dialog (declared nowhere; written from its calls): OK numbers the
    /// grid's sheets in their sheet-set order by component (Renumbering.ApplyAutoNumbers) and closes when it succeeds.
    /// </summary>
    internal class AutoNumberSheets : System.Windows.Forms.Form
    {
        private Application App;
        internal Label lblText;
        internal Button btnOK;
        internal Button btnCancel;

        internal AutoNumberSheets(Application app)
        {
            App = app;
            lblText = new Label();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lblText.Location = new Point(12, 12);
            lblText.Size = new Size(330, 32);
            lblText.Name = "lblText";
            lblText.Text = "Number the sheets in their sheet set order, by component.";
            btnOK.Location = new Point(186, 80);
            btnOK.Size = new Size(75, 26);
            btnOK.Name = "btnOK";
            btnOK.Text = "&OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Location = new Point(267, 80);
            btnCancel.Size = new Size(75, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            btnCancel.Click += new EventHandler(btnCancel_Click);
            // Enter triggers OK and Esc triggers Cancel, so either key runs the same handler as
            // the button's click.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(354, 116);
            Controls.Add(lblText);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            // A fixed tool-window border keeps the dialog from being resized and gives it a small
            // caption, and ShowInTaskbar false keeps it off the taskbar.
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "AutoNumberSheets";
            Text = "Apply Auto-numbering";
            Activated += new EventHandler(AutoNumberSheets_Activated);
            Closed += new EventHandler(AutoNumberSheets_Closed);
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // On a false result the dialog stays open, so the numbering can be run again or the
            // dialog dismissed; it holds no input, so a retry sends exactly the same request.
            bool close = App.Renumbering.ApplyAutoNumbers();
            if (close) Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void AutoNumberSheets_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void AutoNumberSheets_Closed(object sender, EventArgs e)
        {
            // Closed fires after a successful OK, Cancel, Esc or the title-bar close box alike, so
            // the application hears of each close here.
            App.ChildFormClosed();
        }
    }
}
