/*
 * A small dialog built in code that asks for a licence code. OK records the trimmed text in
 * LicenseCode, sets SelectedOk and closes with DialogResult.OK. Cancel, Escape or the window frame
 * leave both fields at their defaults, so either SelectedOk or the dialog result tells whether a
 * code was entered.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs
{
    /// <summary>
    /// The Distributor menu's Install dialog (declared nowhere; written from EditorForm's call): the licence code to
    /// enter; OK sets SelectedOk and LicenseCode (trimmed), Cancel leaves SelectedOk false. The editor compares the code
    /// with the licence's own.
    /// </summary>
    internal class EnterLicenseCode : Form
    {
        /// <summary>
        /// Stays false unless OK is pressed, for example when the window is closed with its
        /// title-bar button or with Escape.
        /// </summary>
        internal bool SelectedOk = false;
        internal string LicenseCode = "";
        private Label lblCode;
        internal TextBox txtCode;
        internal Button btnOK;
        internal Button btnCancel;

        internal EnterLicenseCode()
        {
            lblCode = new Label();
            txtCode = new TextBox();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();
            lblCode.Location = new Point(12, 15);
            lblCode.Size = new Size(90, 20);
            lblCode.Text = "License Code";
            txtCode.Location = new Point(105, 12);
            txtCode.Size = new Size(220, 20);
            txtCode.Name = "txtCode";
            btnOK.Location = new Point(150, 44);
            btnOK.Size = new Size(84, 26);
            btnOK.Name = "btnOK";
            btnOK.Text = "&OK";
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Location = new Point(241, 44);
            btnCancel.Size = new Size(84, 26);
            btnCancel.Name = "btnCancel";
            btnCancel.Text = "&Cancel";
            // The button's DialogResult together with CancelButton lets Cancel and Escape close
            // the modal dialog without a handler.
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(337, 80);
            Controls.Add(lblCode);
            Controls.Add(txtCode);
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Name = "EnterLicenseCode";
            Text = "Enter License Code";
            ResumeLayout(false);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            SelectedOk = true;
            // Trimming drops spaces around the code, so "  ABC  " becomes "ABC"; an empty box
            // still passes through as an empty code.
            LicenseCode = txtCode.Text.Trim();
            // Setting DialogResult ends a modal ShowDialog; Close also closes the form when it is
            // shown modelessly.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
