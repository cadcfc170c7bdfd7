using System.Globalization;
using System.Windows.Forms;
using Bentley.MstnPlatformNET.WinForms;

namespace App.ToolSettings
{
    /// <summary>
    /// Tool settings of the Create Feature Shape by Flood command: the gap tolerance (master units) within which
    /// boundary elements that nearly touch still close the area. The text last used stays the default for the
    /// next run of the command in this session.
    /// </summary>
    internal class FloodCommand : Adapter
    {
        private static string defaultGapTolerance = "0.1";
        private readonly Commands.FloodCommand command;
        private Label lblTolerance;
        internal TextBox txtTolerance;

        internal FloodCommand(Commands.FloodCommand command)
        {
            this.command = command;
            InitializeComponent();
            txtTolerance.Text = defaultGapTolerance;
            AttachToToolSettings(AddInMain.MyAddIn);
        }

        /// <summary>The tolerance a new tool settings window starts with.</summary>
        internal string DefaultGapTolerance
        {
            get { return defaultGapTolerance; }
            set { defaultGapTolerance = value; }
        }

        /// <summary>The typed tolerance; text that is no number gives 0 (only touching elements close the area).</summary>
        internal double GapTolerance
        {
            get
            {
                double value;
                return double.TryParse(txtTolerance.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out value) && value > 0 ? value : 0;
            }
        }

        private void InitializeComponent()
        {
            this.lblTolerance = new Label();
            this.txtTolerance = new TextBox();
            this.SuspendLayout();
            this.lblTolerance.AutoSize = true;
            this.lblTolerance.Location = new System.Drawing.Point(8, 11);
            this.lblTolerance.Name = "lblTolerance";
            this.lblTolerance.Text = "Gap Tolerance:";
            this.txtTolerance.Location = new System.Drawing.Point(100, 8);
            this.txtTolerance.Name = "txtTolerance";
            this.txtTolerance.Size = new System.Drawing.Size(80, 20);
            this.ClientSize = new System.Drawing.Size(220, 36);
            this.Controls.Add(this.lblTolerance);
            this.Controls.Add(this.txtTolerance);
            this.Name = "FloodCommand";
            this.Text = "Create Feature Shape by Flood";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
