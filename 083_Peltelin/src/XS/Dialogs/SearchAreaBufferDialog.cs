/*
 * A fixed-size window edits the two elevation buffers held on Application. The constructor fills
 * both boxes from the current values, OK checks both texts together and writes them back, and each
 * button clears App.ModalForm before closing.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// The Drainage dialog's XS Search Area Buffer setting (declared nowhere; written from its call): the distances above
	/// and below an elevation within which cross sections are searched (Application.XsBufferAboveElev and
	/// XsBufferBelowElev, which the settings' Drainage node first gives); OK keeps two numbers of 0 or more.
	/// </summary>
	internal class SearchAreaBufferDialog : Form
	{
		private Application App;
		private Label lblAbove;
		private Label lblBelow;
		internal TextBox txtAbove;
		internal TextBox txtBelow;
		internal Button btnOK;
		internal Button btnCancel;

		/// <summary>
		/// Both boxes are filled using the invariant culture, the same culture btnOK_Click parses
		/// with, so an unchanged value such as 2.5 reads back as 2.5 whatever the machine's
		/// regional number format.
		/// </summary>
		internal SearchAreaBufferDialog(Application app)
		{
			App = app;
			lblAbove = new Label();
			lblBelow = new Label();
			txtAbove = new TextBox();
			txtBelow = new TextBox();
			btnOK = new Button();
			btnCancel = new Button();
			SuspendLayout();
			lblAbove.Location = new Point(12, 15);
			lblAbove.Size = new Size(130, 20);
			lblAbove.Text = "Buffer above elevation";
			txtAbove.Location = new Point(150, 12);
			txtAbove.Size = new Size(80, 20);
			txtAbove.Name = "txtAbove";
			txtAbove.Text = App.XsBufferAboveElev.ToString(CultureInfo.InvariantCulture);
			lblBelow.Location = new Point(12, 41);
			lblBelow.Size = new Size(130, 20);
			lblBelow.Text = "Buffer below elevation";
			txtBelow.Location = new Point(150, 38);
			txtBelow.Size = new Size(80, 20);
			txtBelow.Name = "txtBelow";
			txtBelow.Text = App.XsBufferBelowElev.ToString(CultureInfo.InvariantCulture);
			btnOK.Location = new Point(40, 70);
			btnOK.Size = new Size(75, 24);
			btnOK.Name = "btnOK";
			btnOK.Text = "&OK";
			btnOK.Click += new EventHandler(btnOK_Click);
			btnCancel.Location = new Point(130, 70);
			btnCancel.Size = new Size(75, 24);
			btnCancel.Name = "btnCancel";
			btnCancel.Text = "&Cancel";
			btnCancel.Click += new EventHandler(btnCancel_Click);
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new Size(245, 104);
			Controls.Add(lblAbove);
			Controls.Add(txtAbove);
			Controls.Add(lblBelow);
			Controls.Add(txtBelow);
			Controls.Add(btnOK);
			Controls.Add(btnCancel);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			Name = "SearchAreaBufferDialog";
			Text = "XS Search Area Buffer";
			ResumeLayout(false);
		}

		/// <summary>
		/// Both values are stored only after both pass. With Float style and the invariant culture,
		/// 1.5 and 1e1 parse, 1,5 fails, and -1 parses but fails the range test. Any failure shows
		/// the warning, leaves the window open and leaves the Application values as they were.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			double above, below;
			if (!double.TryParse(txtAbove.Text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out above) || above < 0
				|| !double.TryParse(txtBelow.Text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out below) || below < 0)
			{
				App.ShowWarningBox("The buffers must be numbers of 0 or more.");
				return;
			}
			App.XsBufferAboveElev = above;
			App.XsBufferBelowElev = below;
			// ModalForm is cleared here and in Cancel, but not on the failure path above, because
			// the window stays up there.
			App.ModalForm = null;
			Close();
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			App.ModalForm = null;
			Close();
		}
	}
}
