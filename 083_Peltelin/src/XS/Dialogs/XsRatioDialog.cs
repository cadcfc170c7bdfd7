/*
 * A fixed-size window edits the cross-section ratio held on Application. Its box opens with the
 * current value, and OK accepts only a valid integer and stores it. Each button clears
 * App.ModalForm before closing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// The Drainage dialog's Horizontal/Vertical Ratio setting (declared nowhere; written from its call): the cross
	/// sections' ratio 1:n (Application.XsRatioValue, by which measured vertical distances are divided); OK keeps a whole
	/// number of 1 or more, Cancel leaves it.
	/// </summary>
	internal class XsRatioDialog : Form
	{
		private Application App;
		private Label lblRatio;
		internal TextBox txtRatio;
		internal Button btnOK;
		internal Button btnCancel;

		internal XsRatioDialog(Application app)
		{
			App = app;
			lblRatio = new Label();
			txtRatio = new TextBox();
			btnOK = new Button();
			btnCancel = new Button();
			SuspendLayout();
			lblRatio.Location = new Point(12, 15);
			lblRatio.Size = new Size(150, 20);
			lblRatio.Text = "Horizontal/Vertical Ratio 1:";
			txtRatio.Location = new Point(165, 12);
			txtRatio.Size = new Size(60, 20);
			txtRatio.Name = "txtRatio";
			txtRatio.Text = App.XsRatioValue.ToString();
			btnOK.Location = new Point(40, 44);
			btnOK.Size = new Size(75, 24);
			btnOK.Name = "btnOK";
			btnOK.Text = "&OK";
			btnOK.Click += new EventHandler(btnOK_Click);
			btnCancel.Location = new Point(125, 44);
			btnCancel.Size = new Size(75, 24);
			btnCancel.Name = "btnCancel";
			btnCancel.Text = "&Cancel";
			btnCancel.Click += new EventHandler(btnCancel_Click);
			AcceptButton = btnOK;
			CancelButton = btnCancel;
			ClientSize = new Size(240, 78);
			Controls.Add(lblRatio);
			Controls.Add(txtRatio);
			Controls.Add(btnOK);
			Controls.Add(btnCancel);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.Manual;
			Name = "XsRatioDialog";
			Text = "Cross Section Ratio";
			ResumeLayout(false);
		}

		/// <summary>
		/// int.TryParse here uses the current culture and integer style. So 3 passes, 2.5 and a
		/// blank box fail, and 0 parses but fails the range test. On failure the warning shows, the
		/// window stays open and XsRatioValue keeps its old value.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			int ratio;
			if (!int.TryParse(txtRatio.Text.Trim(), out ratio) || ratio < 1)
			{
				App.ShowWarningBox("The ratio must be a whole number of 1 or more.");
				return;
			}
			// The write comes before Close, so once the window closes through OK the new ratio is
			// already stored.
			App.XsRatioValue = ratio;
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
