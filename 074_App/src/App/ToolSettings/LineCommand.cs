using System.Windows.Forms;
using Bentley.MstnPlatformNET.WinForms;

namespace App.ToolSettings
{
    /// <summary>
    /// Tool settings of the Place Feature Line command: shown in the host's tool settings window while the command
    /// runs; the command detaches it when it ends.
    /// </summary>
    internal class LineCommand : Adapter
    {
        private readonly Commands.LineCommand command;
        private Label lblFeature;

        internal LineCommand(Commands.LineCommand command)
        {
            this.command = command;
            InitializeComponent();
            lblFeature.Text = "Level: " + (AddInMain.ComApp.ActiveSettings.Level == null ? "" : AddInMain.ComApp.ActiveSettings.Level.Name);
            AttachToToolSettings(AddInMain.MyAddIn);
        }

        private void InitializeComponent()
        {
            this.lblFeature = new Label();
            this.SuspendLayout();
            this.lblFeature.AutoSize = true;
            this.lblFeature.Location = new System.Drawing.Point(8, 8);
            this.lblFeature.Name = "lblFeature";
            this.ClientSize = new System.Drawing.Size(220, 32);
            this.Controls.Add(this.lblFeature);
            this.Name = "LineCommand";
            this.Text = "Place Feature Line";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
