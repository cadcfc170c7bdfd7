using System.Windows.Forms;

namespace APP.Dialogs
{
	/// <summary>
	/// The progress window shown while the files to process are collected: its title carries the count, its bar steps
	/// once a file seen.
	/// </summary>
	internal class ProgressDialog : Form
	{
		private readonly APP.Application App;
		private readonly ProgressBar progressBar1;

		internal ProgressDialog(APP.Application app, string title)
		{
			this.App = app;
			this.Text = title;
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.ControlBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.ClientSize = new System.Drawing.Size(360, 40);
			this.progressBar1 = new ProgressBar { Left = 10, Top = 10, Width = 340, Height = 20 };
			this.Controls.Add(this.progressBar1);
		}

		internal void SetProgressBarRange(int minimum, int maximum)
		{
			this.progressBar1.Minimum = minimum;
			this.progressBar1.Maximum = maximum;
			this.progressBar1.Value = minimum;
		}

		/// <summary>
		/// One step; past the end the bar starts again, as the number of files is not known beforehand.
		/// </summary>
		internal void IncrementProgressBar()
		{
			if (this.progressBar1.Value >= this.progressBar1.Maximum)
				this.progressBar1.Value = this.progressBar1.Minimum;
			else
				this.progressBar1.Value++;
			System.Windows.Forms.Application.DoEvents();
		}
	}
}
