/*
 * A dialog that asks how many placeholder sheets to insert at the grid's current sheet and passes
 * that count to the application's AddSheetPlaceholders. OK closes the dialog only when that call
 * returns true; otherwise the count stays in place for another try. Activation and closing are
 * reported to the application.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The Renumbering menu's Insert Gaps dialog (declared nowhere; written from its calls, beside 212's SequenceSheets,
    /// which was made from it): the gap to open at the grid's current sheet; OK inserts that many placeholder sheets
    /// (Renumbering.AddSheetPlaceholders) and closes when it succeeds.
    /// </summary>
    internal class InsertSheets : System.Windows.Forms.Form
    {
        private Application App;
        internal Label lblText;
        internal NumericUpDown numUpDn;
        internal Button btnOK;
        internal Button btnCancel;

        internal InsertSheets(Application app)
        {
            App = app;
            lblText = new Label();
            numUpDn = new NumericUpDown();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lblText.Location = new Point(12, 12);
            lblText.Size = new Size(330, 32);
            lblText.Name = "lblText";
            lblText.Text = "Number of sheets to insert at the current sheet:";
            numUpDn.Location = new Point(12, 48);
            numUpDn.Size = new Size(80, 20);
            // Minimum is set before Value, which raises the default 0 to 1; together with Maximum
            // this keeps every count the handler reads between 1 and 9999.
            numUpDn.Minimum = 1;
            numUpDn.Maximum = 9999;
            numUpDn.Value = 1;
            numUpDn.Name = "numUpDn";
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
            // Enter runs OK and Esc runs Cancel through the form's accept and cancel buttons.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(354, 116);
            Controls.Add(lblText);
            Controls.Add(numUpDn);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "InsertSheets";
            Text = "Insert Gaps";
            Activated += new EventHandler(InsertSheets_Activated);
            Closed += new EventHandler(InsertSheets_Closed);
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The cast to int turns the decimal Value into the count passed on; for example, 3
            // asks for three placeholders at the current sheet.
            bool close = App.Renumbering.AddSheetPlaceholders((int)numUpDn.Value);
            // A false result keeps the dialog open with the same count, so the user can change it
            // or cancel.
            if (close) Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InsertSheets_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void InsertSheets_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
