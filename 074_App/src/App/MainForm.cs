using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Bentley.MstnPlatformNET.WinForms;
using Bentley.Windowing;
using System.Collections.Generic;
using System.Xml.Linq;
using Bentley.Interop.MicroStationDGN;

namespace App
{
	/// <summary>
	/// Summary description for MainForm.
	/// </summary>
	public class MainForm : Adapter
	{
		/// <summary>
		/// This member holds the Windowing.WindowContent object.
		/// </summary>
		internal WindowContent m_windowContent;


        internal FeatureView featureView;
		internal bool isLoaded;
		private BackgroundWorker backgroundWorker;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

	 
        public MainForm() 
		{

		    isLoaded = false; 
			// Required by the Windows Form Designer
			InitializeComponent();
			// Make our WinForm Adapter a top level form in the WinForm hierarchy.
			AttachAsTopLevelForm(AddInMain.MyAddIn, true);
			// The panel is not opened automatically; it is shown only when requested.
			AutoOpen = false;
			NETDockable = true;

			// Get the main WindowManager instance
			WindowManager windowManager = WindowManager.GetForMicroStation();

			// Create a WindowContent object that represents the WinForm.
			m_windowContent = windowManager.DockPanel(this, "PELTELIN Features", this.Name, (DockLocation)0);
			// With every docking direction turned off the panel can only float.
			m_windowContent.CanDockHorizontally = false;
            m_windowContent.CanDockInCenter = false;
            m_windowContent.CanDockVertically = false;
            m_windowContent.CanRollUpFloating = false;
            m_windowContent.Caption = "PELTELIN Features";
            System.Version ver = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
            // The caption shows the file version, not the assembly version read just above.
            m_windowContent.Caption += string.Format(" {0}", VersionName);
            m_windowContent.FloatingHostForm.FormBorderStyle = FormBorderStyle.SizableToolWindow;
            m_windowContent.FloatingHostForm.Size = new System.Drawing.Size(368, 88);

            // The combo must be filled before the view binds to it and before isLoaded is set, so
            // filling it does not trigger the level display.
            loadData();
            featureView = new FeatureView(this);
		// we must build out data bindings
		featureView.BuildDataBindings();

            // The tool buttons stay disabled until a feature is chosen.
            featureView.EnableDisableButtons(false);
            m_windowContent.ContentCloseQuery += new ContentCloseEventHandler(m_windowContent_ContentCloseQuery);
			this.FormClosed += new FormClosedEventHandler(MainForm_FormClosed);
			// From here on, feature changes update levels and buttons.
			this.isLoaded = true;
        }
        private string VersionName
        {
            get
            {
                System.Reflection.Assembly oAssembly = System.Reflection.Assembly.GetExecutingAssembly();
                System.Diagnostics.FileVersionInfo oVerInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(oAssembly.Location);

                return oVerInfo.FileVersion;
            }
        }

     
        /// <summary>
        /// loads the combo. note: if more then seven seclets we get a horizontal scroll bar
        /// </summary>
        private void loadData() 
        {

            List<string> features = Application.Settings.GetFeatures();
                    cboFeatures.Items.Clear();
                    foreach (string feature in features)
                    {
                    cboFeatures.Items.Add(feature);
                    }
        }

     
		/// <summary>
		/// This sets up the form from being able to accept user interaction
		/// </summary>
		internal void FreezeDisplay()
		{
			this.Enabled = false;
		}

		/// <summary>
		/// This resets the form back so it can accept user interaction
		/// </summary>
		internal void UpdateDisplay()
		{
			this.Enabled = true;
		}
		
		private void m_windowContent_ContentCloseQuery(object sender, ContentCloseEventArgs e)
		{
			// The user has clicked the X button - we should close. We'll cancel the close so that
			// this object remains instantiated for re-display.

			FreezeDisplay();

			if (e.UserAction)
			{
				// Closing by the user is turned into a different close action so the form object
				// survives and can be shown again.
				e.CloseAction = (ContentCloseAction)2;
			}
		}

		private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
		{
			// Null out our opening dialog now so we'll know to create a new one
			// next time.
			Application.MainForm = null;

			// We must call Dispose on our form so it's resources will be freed.
			// Since we are already in Form.Close, don't call Close again.
			Dispose(true);
		}

        private void btnLinearCommand_Click(object sender, EventArgs e)
        {
            App.Commands.LineCommand oLineCommand = new App.Commands.LineCommand();
            oLineCommand.RunCommand();
        }

        private void btnFloodCommand_Click(object sender, EventArgs e)
        {
            App.Commands.FloodCommand oFloodCommand = new App.Commands.FloodCommand();
            oFloodCommand.RunCommand();
        }

        private void btnTraceCommand_Click(object sender, EventArgs e)
        {
            App.Commands.TraceCommand oTraceCommand = new App.Commands.TraceCommand();
            oTraceCommand.RunCommand();
        }

		/// <summary>
		/// Sets the Active Level
		/// </summary>
		internal void setActiveLevel (string featureName) 
		{
			// Catch our exceptions
			try 
			{
				// lets get our levels for this feature in the settings.xml file.
				List<string> levelNames = Application.Settings.GetFeatureLevels(featureName);
				// is there a level name in the settings file?
				if (levelNames.Count == 0) 
				{
					// ops. no.  We have a feature name in "settings.xml", but it hasn't levels!
					// throw an exception. someone has really messed up the "settings.xml" file.
					throw new Exception("No levels found in application settings for this feature.");
				}
				// we will use the first level in the collection
				string levelName =levelNames[0];
				// ok. we have our name. let's use it to set the active level.
				Application.Dgn.SetActiveLevel(levelName);
			}
			catch (Exception ex)
			{
				// show the exception
				Application.ShowException(ex);
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.backgroundWorker = new System.ComponentModel.BackgroundWorker();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.tsMain = new System.Windows.Forms.ToolStrip();
            this.cboFeatures = new System.Windows.Forms.ToolStripComboBox();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnLinearCommand = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.btnFloodCommand = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnTraceCommand = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "FLFlag.ico");
            // 
            // tsMain
            // 
            this.tsMain.AutoSize = false;
            this.tsMain.BackColor = System.Drawing.Color.Transparent;
            this.tsMain.Dock = System.Windows.Forms.DockStyle.None;
            this.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsMain.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.tsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cboFeatures,
            this.toolStripSeparator1,
            this.btnLinearCommand,
            this.toolStripSeparator4,
            this.btnFloodCommand,
            this.toolStripSeparator3,
            this.btnTraceCommand,
            this.toolStripSeparator2});
            this.tsMain.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.tsMain.Location = new System.Drawing.Point(9, 6);
            this.tsMain.Name = "tsMain";
            this.tsMain.Size = new System.Drawing.Size(400, 31);
            this.tsMain.TabIndex = 19;
            this.tsMain.Text = "toolStrip1";
            // 
            // cboFeatures
            // 
            this.cboFeatures.Name = "cboFeatures";
            this.cboFeatures.Size = new System.Drawing.Size(226, 31);
            this.cboFeatures.ToolTipText = "List of Features";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 31);
            // 
            // btnLinearCommand
            // 
            this.btnLinearCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnLinearCommand.Image = ((System.Drawing.Image)(resources.GetObject("btnLinearCommand.Image")));
            this.btnLinearCommand.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnLinearCommand.Name = "btnLinearCommand";
            this.btnLinearCommand.Size = new System.Drawing.Size(28, 28);
            this.btnLinearCommand.Text = "toolStripButton1";
            this.btnLinearCommand.ToolTipText = "Place Feature Line";
            this.btnLinearCommand.Click += new System.EventHandler(this.btnLinearCommand_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(6, 31);
            // 
            // btnFloodCommand
            // 
            this.btnFloodCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFloodCommand.Image = ((System.Drawing.Image)(resources.GetObject("btnFloodCommand.Image")));
            this.btnFloodCommand.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFloodCommand.Name = "btnFloodCommand";
            this.btnFloodCommand.Size = new System.Drawing.Size(28, 28);
            this.btnFloodCommand.Text = "toolStripButton1";
            this.btnFloodCommand.ToolTipText = "Create Feature Shape by Flood";
            this.btnFloodCommand.Click += new System.EventHandler(this.btnFloodCommand_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 31);
            // 
            // btnTraceCommand
            // 
            this.btnTraceCommand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnTraceCommand.Image = ((System.Drawing.Image)(resources.GetObject("btnTraceCommand.Image")));
            this.btnTraceCommand.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnTraceCommand.Name = "btnTraceCommand";
            this.btnTraceCommand.Size = new System.Drawing.Size(28, 28);
            this.btnTraceCommand.Text = "toolStripButton1";
            this.btnTraceCommand.ToolTipText = "Create Feature Shape by Trace";
            this.btnTraceCommand.Click += new System.EventHandler(this.btnTraceCommand_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 31);
            // 
            // MainForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(346, 43);
            this.Controls.Add(this.tsMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "PELTELIN Features";
            this.tsMain.ResumeLayout(false);
            this.tsMain.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

        internal System.Windows.Forms.ToolStrip tsMain;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        internal System.Windows.Forms.ToolStripButton btnLinearCommand;
        internal System.Windows.Forms.ToolStripButton btnFloodCommand;
        internal System.Windows.Forms.ToolStripComboBox cboFeatures;
        internal System.Windows.Forms.ToolStripButton btnTraceCommand;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        internal System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ImageList imageList1;

    }
}
