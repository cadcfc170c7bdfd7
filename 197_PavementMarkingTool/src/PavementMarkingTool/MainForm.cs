/*
 * Builds the dockable MicroStation window that hosts the tool's WPF main control. The constructor
 * attaches the form to the add-in, docks it at the top, creates the main and secondary controls,
 * puts the main one into an ElementHost and loads its stripe data. Closing the form saves
 * Program.settings, so InitSettings must run first, which LoadMain ensures.
 */
using Bentley.MstnPlatformNET.WinForms;

namespace PavementMarkingTool
{
    using Bentley.MstnPlatformNET.InteropServices;
    using Bentley.Windowing;
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    public class MainForm : Adapter
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Integration.ElementHost ElementHostMain;

        public MainForm()
        {
            InitializeComponent();
            this.Text = string.Format("{0} - {1}", ProductName, ProductVersion);

            // Any failure during setup is logged and swallowed, so the constructor can return a
            // form with some controls still null.
            try
            {
                AttachAsTopLevelForm(Program.App, true);
                this.NETDockable = true;

                WindowManager wm = WindowManager.GetForMicroStation();
                this.windowcontent = wm.DockPanel(this, Name, this.Text, DockLocation.Top);

                this.AutoOpen = false;

                this.mainUC = new mainuserform(this);

                // These controls are created once and kept in public fields; only mainUC is placed
                // in the host here.
                this.stripingUC = new StripingControl(null);

                this.separationUC = new SeparationControl();

                this.divergeUC = new DivergeControl();

                this.ecpUC = new EcpUC();

                this.alignmentControlsUC = new AlignmentControls();

                // The ElementHost lets this WinForms adapter show a WPF control, and it fills the
                // client area as set in InitializeComponent.
                this.ElementHostMain.Child = this.mainUC;
                this.ElementHostMain.Visible = true;

                this.mainUC.LoadStripe();

                Program.Log("PELTELIN ORD PAVEMENT MARKINGS TOOL LOADED");
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }
        }

        public mainuserform mainUC;
        public StripingControl stripingUC;
        public SeparationControl separationUC;
        public DivergeControl divergeUC;
        public EcpUC ecpUC;
        public AlignmentControls alignmentControlsUC;

        private Bentley.Windowing.WindowContent windowcontent { get; set; }

        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            Program.settings.SaveSettings();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.ElementHostMain = new System.Windows.Forms.Integration.ElementHost();
            this.SuspendLayout();
            //
            // ElementHostMain
            //
            this.ElementHostMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ElementHostMain.Location = new System.Drawing.Point(0, 0);
            this.ElementHostMain.Name = "ElementHostMain";
            this.ElementHostMain.Size = new System.Drawing.Size(572, 695);
            this.ElementHostMain.TabIndex = 0;
            this.ElementHostMain.Child = null;
            //
            // MainForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(572, 695);
            this.Controls.Add(this.ElementHostMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "MainForm";
            this.FormClosing += MainForm_FormClosing;
            this.ResumeLayout(false);
        }
    }
}
