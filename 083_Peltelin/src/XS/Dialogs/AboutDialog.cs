using System;
using System.Drawing;
using System.Windows.Forms;

namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// The About box of the main form and the Drainage and Place XS Cells dialogs (declared nowhere; written from their
	/// calls): the program's version and the calling tool's description; OK closes it.
	/// </summary>
	internal class AboutDialog : Form
	{
		private Application App;
		private Label lblVersion;
		private Label lblDescription;
		internal Button btnOK;

		internal AboutDialog(Application app, string description)
		{
			App = app;
			lblVersion = new Label();
			lblDescription = new Label();
			btnOK = new Button();
			SuspendLayout();
			lblVersion.Location = new Point(12, 12);
			lblVersion.Size = new Size(360, 20);
			lblVersion.Name = "lblVersion";
			lblVersion.Text = APP.Versioning.VersionInformation.FullVersion;
			lblDescription.Location = new Point(12, 40);
			lblDescription.Size = new Size(360, 60);
			lblDescription.Name = "lblDescription";
			lblDescription.Text = description;
			btnOK.Location = new Point(150, 108);
			btnOK.Size = new Size(84, 26);
			btnOK.Name = "btnOK";
			btnOK.Text = "&OK";
			btnOK.Click += new EventHandler(btnOK_Click);
			AcceptButton = btnOK;
			ClientSize = new Size(384, 144);
			Controls.Add(lblVersion);
			Controls.Add(lblDescription);
			Controls.Add(btnOK);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			Name = "AboutDialog";
			Text = "About";
			ResumeLayout(false);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			App.ModalForm = null;
			Close();
		}
	}
}
