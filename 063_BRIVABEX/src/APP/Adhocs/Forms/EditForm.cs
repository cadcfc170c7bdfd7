/*
 * A dialog that edits one adhoc row in place: every read and write finds the row again by ID
 * through AdhocRow. Load first fills the type list from the table, then the three boxes from the
 * row. OK writes the boxes back and closes, while Activated and Closed report to App through
 * ChildFormActivated and ChildFormClosed. AdhocToEdit must be set before the form loads.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Adhocs.Forms
{
    /// <summary>
    /// Edits one row of App.AdhocsDataSet's "Adhocs" table (AdhocToEdit is its ID): name, type and
    /// value. OK writes the three fields back to the row; Cancel leaves it as it was. MainForm opens it
    /// as the child form for Add New (on the row just added) and for the grid's Edit button.
    /// </summary>
    internal class EditForm : Form
    {
        private readonly Application App;
        private readonly TextBox txtName = new TextBox();
        private readonly ComboBox cboType = new ComboBox();
        private readonly TextBox txtValue = new TextBox();
        private readonly Button btnOK = new Button();
        private readonly Button btnCancel = new Button();

        /// <summary>The ID of the adhoc row this form edits.</summary>
        internal int AdhocToEdit = -1;

        internal EditForm(Application app)
        {
            App = app;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            Text = "Edit Adhoc";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(330, 130);

            int y = 10;
            foreach (var pair in new[] { Tuple.Create("Name", (Control)txtName), Tuple.Create("Type", (Control)cboType), Tuple.Create("Value", (Control)txtValue) })
            {
                Controls.Add(new Label { Text = pair.Item1, Location = new Point(10, y + 3), AutoSize = true });
                pair.Item2.Location = new Point(70, y);
                pair.Item2.Width = 250;
                Controls.Add(pair.Item2);
                y += 28;
            }
            txtName.Name = "txtName";
            cboType.Name = "cboType";
            txtValue.Name = "txtValue";
            cboType.DropDownStyle = ComboBoxStyle.DropDown;

            btnOK.Text = "OK";
            btnOK.Location = new Point(164, y + 6);
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Text = "Cancel";
            btnCancel.Location = new Point(245, y + 6);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            AcceptButton = btnOK;
            CancelButton = btnCancel;

            Load += new EventHandler(EditForm_Load);
            Activated += new EventHandler(EditForm_Activated);
            Closed += new EventHandler(EditForm_Closed);
        }

        /// <summary>
        /// Returns the first non-deleted row whose ID equals AdhocToEdit, or null when none does.
        /// Deleted rows are skipped because their fields can no longer be read, and the cast
        /// expects ID to hold an int.
        /// </summary>
        private DataRow AdhocRow()
        {
            DataTable table = App.AdhocsDataSet.Tables["Adhocs"];
            foreach (DataRow row in table.Rows)
                if (row.RowState != DataRowState.Deleted && (int)row["ID"] == AdhocToEdit)
                    return row;
            return null;
        }

        private void EditForm_Load(object sender, EventArgs e)
        {
            // The type list offers the types the table already holds.
            foreach (DataRow row in App.AdhocsDataSet.Tables["Adhocs"].Rows)
            {
                if (row.RowState == DataRowState.Deleted) continue;
                string type = row["AdhocType"].ToString();
                // Empty types are left out and repeats are added once, so the list holds each
                // distinct type once.
                if (type.Length > 0 && !cboType.Items.Contains(type)) cboType.Items.Add(type);
            }

            DataRow adhoc = AdhocRow();
            // With no matching row, such as AdhocToEdit left at -1, the boxes stay empty.
            if (adhoc == null) return;
            txtName.Text = adhoc["AdhocName"].ToString();
            cboType.Text = adhoc["AdhocType"].ToString();
            txtValue.Text = adhoc["AdhocValue"].ToString();
        }

        private void EditForm_Activated(object sender, EventArgs e)
        {
            App.ChildFormActivated();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            DataRow adhoc = AdhocRow();
            // If the row has gone, OK just closes without writing anything.
            if (adhoc != null)
            {
                adhoc["AdhocName"] = txtName.Text.Trim();
                adhoc["AdhocType"] = cboType.Text.Trim();
                // Name and type are trimmed, but the value is stored exactly as typed, spaces
                // included.
                adhoc["AdhocValue"] = txtValue.Text;
            }
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void EditForm_Closed(object sender, EventArgs e)
        {
            App.ChildFormClosed();
        }
    }
}
