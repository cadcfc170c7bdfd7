/*
 * Builds the tool window, a form that hosts one WPF panel on each designer tab page. The form is
 * attached to the add-in and registered with the MicroStation window manager as a floating
 * dockable panel. The panels are kept in public fields so other code can reach them. Tab placement
 * comes from the saved user setting. An exception during setup is logged rather than rethrown, so
 * the form still exists with whatever was built before the failure. CloseCompletely closes the
 * dock content and then the form.
 */
using System;
using System.Windows.Forms;
using BM = Bentley.MstnPlatformNET.WinForms;
using BW = Bentley.Windowing;

namespace BraviLia
{
    public partial class MainForm : BM.Adapter
    {
        public MainAssembly mna;
        public APP.PeltelinSigns.Forms.ToolboxLabel toolBoxLabel;
        public APP.PeltelinSigns.Forms.ToolboxOther toolBoxOther;
        public APP.PeltelinSigns.Forms.ToolboxSettings toolBoxSettings;

        private BW.WindowContent windowContent;


        public MainForm()
        {
            InitializeComponent();
            // The title takes the form "ProductName - ProductVersion".
            Text = String.Format("{0} - {1}", ProductName, ProductVersion);
            try
            {
                // Add the form to the Windows Framework, associating it with our add-in.
                // This will make the form go away automatically when the add-in unloads.
                AttachAsTopLevelForm(SignsApp.App, true);
                NETDockable = true;
                var wm = BW.WindowManager.GetForMicroStation();
                // The returned content is kept so that CloseCompletely can close the docked panel.
                this.windowContent = wm.DockPanel(this, this.Name, this.Text, BW.DockLocation.Floating);
                AutoOpen = false;

                mna = new MainAssembly();
                toolBoxLabel = new APP.PeltelinSigns.Forms.ToolboxLabel();
                toolBoxOther = new APP.PeltelinSigns.Forms.ToolboxOther();
                // Only the settings panel receives the form itself.
                toolBoxSettings = new APP.PeltelinSigns.Forms.ToolboxSettings(this);
                eHostAC.Child = mna;
                eHostAC.Visible = true;
                eHostLabels.Child = toolBoxLabel;
                eHostLabels.Visible = true;
                eHostTool.Child = toolBoxOther;
                eHostTool.Visible = true;
                eHostUser.Child = toolBoxSettings;
                eHostUser.Visible = true;

                // Any saved text that contains "Right" puts the tabs on the right. Every other
                // value puts them on top.
                if (Cadmanage.Properties.Settings.Default.userTabAlignment.Contains("Right"))
                {
                    tabMain.Alignment = TabAlignment.Right;
                }
                else
                {
                    tabMain.Alignment = TabAlignment.Top;
                }

                tabMain.SelectedIndexChanged += TabMain_SelectedIndexChanged;

                Common.LogUtility.Log("PELTELIN ORD SIGNS LOADED");
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogError("Mainform Init - Exception: " + ex.Message);
                Common.LogUtility.LogEx(ex);
            }
        }

        /// <summary>
        /// Every tab switch starts MicroStation's default command, which ends whatever tool was
        /// active.
        /// </summary>
        private void TabMain_SelectedIndexChanged(object sender, EventArgs e)
        {
            SignsApp.microstation.CommandState.StartDefaultCommand();
        }

        /// <summary>
        /// The dock content is closed before the form itself.
        /// </summary>
        public void CloseCompletely()
        {
            windowContent.Close();
            this.Close();
        }
    }
}
