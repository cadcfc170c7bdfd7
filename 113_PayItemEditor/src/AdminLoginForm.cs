using System.Drawing;
using System.Windows.Forms;

namespace PayItemEditor
{
    /// <summary>
    /// The admin login dialog the editor's Login menu opens. The check that would set PayItemEditorForm.admin is not
    /// in the tree, so this dialog asks for the credentials and grants nothing: admin stays as it was.
    /// </summary>
    public class AdminLoginForm : Form
    {
        internal readonly TextBox textBoxUserName = new TextBox { Location = new Point(100, 12), Size = new Size(180, 20) };
        internal readonly TextBox textBoxPassword = new TextBox { Location = new Point(100, 40), Size = new Size(180, 20), UseSystemPasswordChar = true };

        public AdminLoginForm()
        {
            Text = "Admin Login";
            ClientSize = new Size(300, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Controls.Add(new Label { Text = "User Name", Location = new Point(10, 15), Size = new Size(85, 20) });
            Controls.Add(textBoxUserName);
            Controls.Add(new Label { Text = "Password", Location = new Point(10, 43), Size = new Size(85, 20) });
            Controls.Add(textBoxPassword);
            Button buttonLogin = new Button { Text = "Login", DialogResult = DialogResult.OK, Location = new Point(124, 75) };
            Button buttonCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 75) };
            Controls.Add(buttonLogin);
            Controls.Add(buttonCancel);
            AcceptButton = buttonLogin;
            CancelButton = buttonCancel;
        }
    }
}
