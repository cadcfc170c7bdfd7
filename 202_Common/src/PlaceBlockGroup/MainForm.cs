using Bentley.MstnPlatformNET.WinForms;

namespace PlaceBlockGroup
{
    using Bentley.Windowing;
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// The add-in's main window (Program.LoadMain shows it): a host panel holding the WPF cell-group form
    /// (PlaceBlockGroupForm), attached to the add-in and docked at the top of the host's window, as the pavement-marking
    /// add-in's main window holds its form.
    /// </summary>
    public class MainForm : Adapter
    {
        private System.ComponentModel.IContainer components;
        // The host panel and the WPF form are typed by what this class needs of them, so that the add-in's Program
        // (which holds a MainForm) loads where the WPF assemblies are missing; only opening the window needs them.
        private System.Windows.Forms.Control ElementHostMain;

        public System.ComponentModel.INotifyPropertyChanged placeBlockGroupForm;

        private WindowContent windowcontent { get; set; }

        public MainForm()
        {
            InitializeComponent();
            this.Text = "PELTELIN Place Cell Group";

            try
            {
                AttachAsTopLevelForm(Program.App, true);
                this.NETDockable = true;

                WindowManager wm = WindowManager.GetForMicroStation();
                this.windowcontent = wm.DockPanel(this, Name, this.Text, DockLocation.Top);

                this.AutoOpen = false;

                PlaceBlockGroupForm form = new PlaceBlockGroupForm();
                this.placeBlockGroupForm = form;
                ((System.Windows.Forms.Integration.ElementHost)this.ElementHostMain).Child = form;
                this.ElementHostMain.Visible = true;
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }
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
            System.Windows.Forms.Integration.ElementHost elementHost = new System.Windows.Forms.Integration.ElementHost();
            this.ElementHostMain = elementHost;
            this.SuspendLayout();
            //
            // ElementHostMain
            //
            this.ElementHostMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ElementHostMain.Location = new System.Drawing.Point(0, 0);
            this.ElementHostMain.Name = "ElementHostMain";
            this.ElementHostMain.Size = new System.Drawing.Size(572, 695);
            this.ElementHostMain.TabIndex = 0;
            elementHost.Child = null;
            //
            // MainForm
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(572, 695);
            this.Controls.Add(this.ElementHostMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "MainForm";
            this.ResumeLayout(false);
        }
    }
}
