/*
 * A fixed tool window serves as a launcher whose menu opens report and utility forms through the
 * shared Application object. Each launch hides this window, creates the form with App, stores it
 * on App and registers it as the primary form before showing it. Closing is handed to the host
 * through App.SendMessage and the local close is cancelled unless AllowClose is set. Activation
 * registers this window's handle with the host once, then passes focus to an open message box or a
 * tracked modal form.
 */
using System;
using System.Windows.Forms;
using System.IO;

// ReSharper disable All
namespace Peltelin.XS
{
  namespace Dialogs
  {
    public class Main : System.Windows.Forms.Form
    {
      /// <summary>
      /// Shared application object: every handler reads and stores forms on it and talks to the
      /// host through it.
      /// </summary>
      internal Application App;
      /// <summary>
      /// When true, Main_FormClosing returns early and lets the close go ahead; otherwise every
      /// close is cancelled.
      /// </summary>
      internal bool AllowClose;
      internal bool CancelFormClosing;
      private AboutDialog DlgAboutDialog;
      private bool FormInitialized;
      private System.Windows.Forms.MainMenu reportsMenu;
      private System.Windows.Forms.MenuItem mnuReports;
      private System.Windows.Forms.MenuItem mnuReportsERSDrainage;
      private System.Windows.Forms.MenuItem mnuReportsERSEarthwork;

      private System.Windows.Forms.MenuItem mnuReportsXSDigitizer;
      private System.Windows.Forms.MenuItem menuItem3;
      private System.Windows.Forms.MenuItem mnuReportsExit;

      private System.Windows.Forms.MenuItem mnuHelp;
      private System.Windows.Forms.MenuItem mnuHelpContents;
      private System.Windows.Forms.MenuItem mnuHelpAbout;
      private System.Windows.Forms.MenuItem menuItem1;
      private System.Windows.Forms.MenuItem mnuUtilitiesPlaceXSCells;
      private System.ComponentModel.IContainer components;

      internal Main(Application app)
      {
        App = app;
        InitializeComponent();
      }

      protected override void Dispose(bool disposing)
      {
        if (disposing)
        {
          if (components != null)
          {
            components.Dispose();
          }
        }
        base.Dispose(disposing);
      }

      private void InitializeComponent()
      {
        components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Main));
        reportsMenu = new System.Windows.Forms.MainMenu(components);
        mnuReports = new System.Windows.Forms.MenuItem();
        mnuReportsERSDrainage = new System.Windows.Forms.MenuItem();
        mnuReportsERSEarthwork = new System.Windows.Forms.MenuItem();
        mnuReportsXSDigitizer = new System.Windows.Forms.MenuItem();
        menuItem3 = new System.Windows.Forms.MenuItem();
        mnuReportsExit = new System.Windows.Forms.MenuItem();

        menuItem1 = new System.Windows.Forms.MenuItem();
        mnuUtilitiesPlaceXSCells = new System.Windows.Forms.MenuItem();
        mnuHelp = new System.Windows.Forms.MenuItem();
        mnuHelpContents = new System.Windows.Forms.MenuItem();
        mnuHelpAbout = new System.Windows.Forms.MenuItem();
        SuspendLayout();
        // 
        // reportsMenu
        // 
        reportsMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
    mnuReports,
    menuItem1,
    mnuHelp});
        // 
        // mnuReports
        // 
        mnuReports.Index = 0;
        mnuReports.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
    mnuReportsERSDrainage,
    mnuReportsERSEarthwork,
    mnuReportsXSDigitizer,
    menuItem3,
    mnuReportsExit});
        mnuReports.Text = "&Reports";
        // 
        // mnuReportsXSDigitizer
        // 
        // The two report menu items (their handlers were there, nothing showed them)
        mnuReportsERSDrainage.Index = 0;
        mnuReportsERSDrainage.Text = "ERS &Drainage";
        mnuReportsERSDrainage.Click += new System.EventHandler(mnuReportsERSDrainage_Click);
        mnuReportsERSEarthwork.Index = 1;
        mnuReportsERSEarthwork.Text = "ERS &Earthwork";
        mnuReportsERSEarthwork.Click += new System.EventHandler(mnuReportsERSEarthwork_Click);
        mnuReportsXSDigitizer.Index = 2;
        mnuReportsXSDigitizer.Text = "&XS Digitizer";
        mnuReportsXSDigitizer.Click += new System.EventHandler(mnuReportsXSDigitizer_Click);
        // 
        // menuItem3
        // 
        menuItem3.Index = 3;
        menuItem3.Text = "-";
        // 
        // mnuReportsExit
        // 
        mnuReportsExit.Index = 4;
        mnuReportsExit.Text = "E&xit";
        mnuReportsExit.Click += new System.EventHandler(mnuReportsExit_Click);
        // 
        // menuItem1
        // 
        menuItem1.Index = 1;
        menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
    mnuUtilitiesPlaceXSCells});
        menuItem1.Text = "&Utilities";
        // 
        // mnuUtilitiesPlaceXSCells
        // 
        mnuUtilitiesPlaceXSCells.Index = 0;
        mnuUtilitiesPlaceXSCells.Text = "Place XS Cells";
        mnuUtilitiesPlaceXSCells.Click += new System.EventHandler(mnuUtilitiesPlaceXSCells_Click);
        // 
        // mnuHelp
        // 
        mnuHelp.Index = 2;
        mnuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
    mnuHelpContents,
    mnuHelpAbout});
        mnuHelp.Text = "&Help";
        // 
        // mnuHelpAbout
        // 
        mnuHelpContents.Index = 0;
        mnuHelpContents.Text = "&Contents";
        mnuHelpContents.Click += new System.EventHandler(mnuHelpContents_Click);
        mnuHelpAbout.Index = 1;
        mnuHelpAbout.Text = "&About";
        mnuHelpAbout.Click += new System.EventHandler(mnuHelpAbout_Click);
        // 
        // Main
        // 
        AutoScaleBaseSize = new System.Drawing.Size(5, 13);
        ClientSize = new System.Drawing.Size(316, -1);
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
        Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
        MaximizeBox = false;
        Menu = reportsMenu;
        MinimizeBox = false;
        Name = "Main";
        Text = "PELTELIN Cross Section Reports";
        this.Deactivate += new System.EventHandler(Main_Deactivate);
        this.Activated += new System.EventHandler(Main_Activated);
        this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(Main_FormClosing);
        ResumeLayout(false);

      }

      /// <summary>
      /// FormInitialized makes the handle message and the move to (200, 150) happen on the first
      /// activation only. On every activation, an open message box found by App.MessageBoxExFocus
      /// takes precedence; otherwise App.ActivateModalForm is called.
      /// </summary>
      private void Main_Activated(object sender, System.EventArgs e)
      {
        if (!FormInitialized)
        {
          FormInitialized = true;
          App.SendMessage("SetAppWindowOwned:" + Handle.ToString());  
          SetDesktopLocation(200, 150);
        }

        if (App.MessageBoxExFocus())
        {
          return;
        }
        App.ActivateModalForm();
      }

      /// <summary>
      /// TopMost is set true and then false, so the window ends up not pinned on top.
      /// </summary>
      private void Main_Deactivate(System.Object sender, System.EventArgs e)
      {
        this.TopMost = true;
        this.TopMost = false;
      }

      /// <summary>
      /// Unless AllowClose is set, the host decides whether the application closes, so e.Cancel is
      /// always set here. Any non-empty reply from CloseApplication is shown as a message box.
      /// </summary>
      private void Main_FormClosing(System.Object sender, System.Windows.Forms.FormClosingEventArgs e)
      {
        if (AllowClose)
        {
          return;
        }

        // Activate main MicroStation window
        App.SendMessage("SetMicroStationTop");
        // Send key: Open modal dialog, user choice to close
        string result = App.SendMessage("CloseApplication");

        // MsgBox result: True, App has open forms, user wants to close
        // Should never receive a null string
        if (result.Length > 0)
        {
          App.ShowMessageBox(result);
        }

        e.Cancel = true;
      }
      /// <summary>
      /// Hide comes first, so the launcher is out of view while the new form is active.
      /// </summary>
      private void mnuReportsERSDrainage_Click(object sender, System.EventArgs e)
      {
        Hide();

        App.Drainage = new Drainage(App);
        App.SetPrimaryForm(App.Drainage);

        App.Drainage.Show();
      }

      private void mnuReportsERSEarthwork_Click(object sender, System.EventArgs e)
      {
        Hide();

        App.Embankment = new Embankment(App);
        App.SetPrimaryForm(App.Embankment);

        App.Embankment.Show();
      }

      private void mnuReportsXSDigitizer_Click(object sender, System.EventArgs e)
      {
        Hide();

        App.Digitizer = new Digitizer(App);
        App.SetPrimaryForm(App.Digitizer);

        App.Digitizer.Show();
      }

      /// <summary>
      /// Close raises FormClosing, so this follows the same host-driven path as the title-bar close
      /// button.
      /// </summary>
      private void mnuReportsExit_Click(object sender, System.EventArgs e)
      {
        // Picks up same routine as X on form 
        Close();
      }

   
      private void mnuUtilitiesPlaceXSCells_Click(object sender, System.EventArgs e)
      {
        Hide();

        App.PlaceXSCells = new PlaceXSCells(App);
        App.SetPrimaryForm(App.PlaceXSCells);
        App.PlaceXSCells.Show();
      }

      private void mnuHelpContents_Click(object sender, System.EventArgs e)
      {
        // The help file is installed with the application
        string helpFile = System.AppDomain.CurrentDomain.BaseDirectory + @"Peltelin_XS_Reports.chm";

        if (File.Exists(helpFile))
        {
          Help.ShowHelp(this, helpFile, HelpNavigator.TableOfContents);
          return;
        }

        // The form's title text is used as the caption of the message box.
        string message =  "Unable to find Help file: " + helpFile;
        MessageBox.Show(message, Text, MessageBoxButtons.OK,
                        MessageBoxIcon.Exclamation);
      }

      private void mnuHelpAbout_Click(object sender, System.EventArgs e)
      {
        string description = "PELTELIN Cross Section Report Tools: Launches cross section utilities.";
        DlgAboutDialog = new AboutDialog(App, description);

        // Track the dialog so we can put it on top when reactivated
        App.ModalForm = DlgAboutDialog;

        App.ShowChildForm(DlgAboutDialog);
      }
    }
  }
}
