/*
 * A dialog that picks how sheets are ordered within each design file and hands that choice to the
 * application's renumbering methods as a code from 1 to 3. OK passes the code to
 * ApplySheetOrdering and closes only when that call returns true. A false result leaves the dialog
 * open with the same choice, so the user can try again or cancel. Activation and closing are
 * reported to the application through its ChildFormActivated and ChildFormClosed methods.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.ChildForms
{
    /// <summary>
    /// The Auto-numbering menu's Set Sheet Order dialog (declared nowhere; written from its calls): the order sheets take
    /// within a design file's sheet grid (SheetInfo.GetSheetPosition: 1 down each column, 2 down each column from the
    /// bottom, 3 along each row); OK orders the grid's sheets so (Renumbering.ApplySheetOrdering) and closes when it
    /// succeeds.
    /// </summary>
    internal class AutoNumberSheetOrder : System.Windows.Forms.Form
    {
        private Application App;
        internal Label lblText;
        internal ComboBox cboChoice;
        internal Button btnOK;
        internal Button btnCancel;

        internal AutoNumberSheetOrder(Application app)
        {
            App = app;
            lblText = new Label();
            cboChoice = new ComboBox();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lblText.Location = new Point(12, 12);
            lblText.Size = new Size(330, 32);
            lblText.Name = "lblText";
            lblText.Text = "Sheet order within each design file:";
            // DropDownList allows no typed text and SelectedIndex 0 preselects the first entry, so
            // the index read by OK is always 0, 1 or 2 and never -1.
            cboChoice.DropDownStyle = ComboBoxStyle.DropDownList;
            cboChoice.Location = new Point(12, 48);
            cboChoice.Size = new Size(200, 21);
            // The order of these items is the order of the codes: moving or inserting an item
            // changes which number each label sends.
            cboChoice.Items.AddRange(new object[] { "Left to Right", "Right to Left", "Bottom to Top" });
            cboChoice.SelectedIndex = 0;
            cboChoice.Name = "cboChoice";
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
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(354, 116);
            Controls.Add(lblText);
            Controls.Add(cboChoice);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Name = "AutoNumberSheetOrder";
            Text = "Set Sheet Order";
            Activated += new EventHandler(AutoNumberSheetOrder_Activated);
            Closed += new EventHandler(AutoNumberSheetOrder_Closed);
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The zero-based index becomes a one-based code: Left to Right sends 1, Right to Left
            // sends 2 and Bottom to Top sends 3.
            bool close = App.Renumbering.ApplySheetOrdering(cboChoice.SelectedIndex + 1);
            if (close) Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void AutoNumberSheetOrder_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void AutoNumberSheetOrder_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
