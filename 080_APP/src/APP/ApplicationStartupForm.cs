/*
 * Runs a tiny borderless form off-screen and out of the taskbar as the message loop. With no
 * arguments it only shows version information and exits. On first activation it builds the
 * Application with this form. Code can then call StartAbortTimer with a window handle to watch. A
 * one-second timer polls that window and closes this form once GetWindowLong returns zero, and
 * closing the form stops the timer.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime;
using System.Runtime.InteropServices;
using BRIVABEX.Versioning;

namespace APP
{
	public class ApplicationStartupForm : Form
	{
		#region vars

		internal Application App;
		internal string[] Arguments;
		private bool FormInitialized = false;
		private IntPtr AbortCheckHwnd = IntPtr.Zero;
		private IntPtr iptrZero = new IntPtr(0);
		private int GWL_HINSTANCE = -6;
		private Container components = null;
		#endregion

		[DllImport( "user32.dll", EntryPoint = "GetWindowLong" )]
		static extern IntPtr GetWindowLongPtr( IntPtr hWnd, int nIndex );

		[STAThread]
		private static void Main( string[] args )
		{
			// Without arguments no form is created, so the version dialog is the whole run.
			if (args.Length == 0)
			{
				MessageBox.Show(VersionInformation.FullVersion, "PELTELIN Signals", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			System.Windows.Forms.Application.Run(new ApplicationStartupForm(args));
		}

		public ApplicationStartupForm(string [] args)
		{
			Arguments = args;
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.AutoScaleMode = AutoScaleMode.Inherit;
			this.ClientSize = new Size( 32, 32 );
			this.FormBorderStyle = FormBorderStyle.None;
			this.Location = new Point( -1000, -1000 );
			this.Name = "ApplicationStartupForm";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.Text = "ApplicationStartupForm";
			this.Deactivate += new EventHandler( ApplicationStartupForm_Deactivate );
			this.Activated += new EventHandler( ApplicationStartupForm_Activated );
			this.FormClosed += new FormClosedEventHandler( ApplicationStartupForm_FormClosed );
			this.ResumeLayout( false );
		}

		private void ApplicationStartupForm_Activated(object sender, EventArgs e)
		{
			// Activated fires on every focus gain, so the flag makes the Application get built
			// exactly once.
			if (!FormInitialized)
			{
				FormInitialized = true;
				App = new Application(this);
			}
		}

		/// <summary>
		/// Timer to see if the host application is being closed.  If it is, then close this app.
		/// </summary>
		private System.Windows.Forms.Timer AbortTimer;
		internal void StartAbortTimer(IntPtr abort_check_hwnd)
		{
			// A zero handle means there is nothing to watch, so no timer is created and the form
			// stays open until it is closed some other way.
			if (abort_check_hwnd == iptrZero)
				return;

			AbortCheckHwnd	= abort_check_hwnd;
			AbortTimer		= new System.Windows.Forms.Timer();
			AbortTimer.Interval = 1000;
			AbortTimer.Tick += new EventHandler(AbortTimer_Tick);
			AbortTimer.Start();
		}

		void AbortTimer_Tick(object sender, EventArgs e)
		{
			// GetWindowLong returns zero when the watched handle no longer refers to a window, and
			// that is taken as the host having closed.
			IntPtr testHwnd = GetWindowLongPtr(AbortCheckHwnd, GWL_HINSTANCE);
			if (testHwnd == iptrZero)
			{
				AbortTimer.Stop();
				Close();
			}
		}

		private void ApplicationStartupForm_Deactivate( object sender, EventArgs e )
		{
			// lets pop this thing to the top - but not stay there
			TopMost = true;
			TopMost = false;
		}

		private void ApplicationStartupForm_FormClosed( object sender, FormClosedEventArgs e )
		{
			// AbortTimer is still null if StartAbortTimer was never called or returned early on a
			// zero handle.
			if (AbortTimer != null)
			{
				AbortTimer.Stop();
				AbortTimer = null;	
			}
		}
	}
}
