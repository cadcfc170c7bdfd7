using System.Drawing;
using System.Windows.Forms;

namespace BRIVABEX
{
    /// <summary>
    /// The small progress window of the navigator's longer steps (declared nowhere; written from their calls): a caption
    /// and a bar whose range the step sets and which it moves on one step a record; Close ends it. The steps run on the
    /// form's thread, so each increment repaints the bar.
    /// </summary>
    internal class ProgressDialog : Form
    {
        private Application App;
        internal ProgressBar progressBar1;

        internal ProgressDialog(Application app, string caption)
        {
            App = app;
            progressBar1 = new ProgressBar();
            SuspendLayout();
            progressBar1.Location = new Point(8, 8);
            progressBar1.Size = new Size(284, 20);
            progressBar1.Minimum = 0;
            progressBar1.Maximum = 100;
            progressBar1.Step = 1;
            ClientSize = new Size(300, 36);
            Controls.Add(progressBar1);
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ControlBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Name = "ProgressDialog";
            Text = caption;
            ResumeLayout(false);
        }

        internal void SetProgressBarRange(int minimum, int maximum)
        {
            progressBar1.Minimum = minimum;
            progressBar1.Maximum = System.Math.Max(minimum, maximum);
            progressBar1.Value = minimum;
        }

        /// <summary>One step on; past the end it starts again from the beginning.</summary>
        internal void IncrementProgressBar()
        {
            if (progressBar1.Value >= progressBar1.Maximum) progressBar1.Value = progressBar1.Minimum;
            else progressBar1.PerformStep();
            progressBar1.Refresh();
        }
    }
}
