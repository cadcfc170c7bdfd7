/*
 * Shows a "please wait" window driven by a BusyForm owner. A timer and the Shown event both call
 * UpdateContent, which polls the owner's CloseEvent and UpdateEvent with a zero timeout so the UI
 * thread never blocks. It then either closes the window or copies the owner's text, bar visibility
 * and progress across.
 */
using System;
using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
	public partial class BusyFormWindow : Form
	{
		public BusyFormWindow()
		{
			InitializeComponent();
		}

		public string DisplayText
		{
			get { return lblText.Text; }
			set { lblText.Text = value; }
		}

		public BusyForm FormOwner { get; set; }

		public bool ShowProgressBar
		{
			get { return pbProgress.Visible; }
			set
			{
				// Returning on an unchanged value stops the height from being adjusted twice; with
				// the designer's 26 px bar each real change moves the height by 34.
				if (pbProgress.Visible == value) return;

				pbProgress.Visible = value;

				if (pbProgress.Visible)
					Height += pbProgress.Height + 8;
				else
					Height -= pbProgress.Height + 8;
			}
		}

		// Timer event handler to check for events and update form if one has been called
		private void tEventCheck_Tick(object sender, EventArgs e)
		{
			UpdateContent();
		}

		private void UpdateContent()
		{
			if (FormOwner == null) return;

			// Close is tested first, so once closing is signalled any pending update is ignored.
			if (FormOwner.CloseEvent.WaitOne(0, false))
			{
				Close();
			}
			else if (FormOwner.UpdateEvent.WaitOne(0, false))
			{
				DisplayText = FormOwner.DisplayText;
				ShowProgressBar = FormOwner.ShowProgressBar;

				if (pbProgress.Visible)
					pbProgress.Value = FormOwner.Progress;
			}
		}

		private void BusyFormWindow_Shown(object sender, EventArgs e)
		{
			UpdateContent();
		}

		private void BusyFormWindow_Load(object sender, EventArgs e)
		{
			DisableCloseButton.Disable(this);
		}

		private void BusyFormWindow_SizeChanged(object sender, EventArgs e)
		{
			DisableCloseButton.Disable(this);
		}
	}
}
