/*
 * Starts the add-in in two steps. MicroStation calls Run, which saves the command line and arms a
 * 50 ms Windows Forms timer; a reload does the same with its new command line. On the first tick
 * the timer stops and AppLoad parses the command line, builds the Application object, works out
 * the assembly folder and calls Startup. If any of that fails, the exception text is shown and the
 * Application is asked to unload.
 */
using System;
using System.Windows.Forms;
using Bentley.MicroStation;

namespace APP
{
	/// <summary>
	/// Application
	/// </summary>
	[Bentley.MicroStation.AddIn(MdlTaskID="Peltelin.Landscape.net", KeyinTree="")]
	internal sealed class AddInMain : Bentley.MicroStation.AddIn
	{
		internal bool RunningAsInitApp = false;
		internal bool UnloadAllowed = false;
		internal IntPtr MessagingHandle = (IntPtr)0;
		/// <summary>
		/// Set by the constructor, so MyAddin returns the instance MicroStation created.
		/// </summary>
		static AddInMain s_addin = null;
		static Bentley.Interop.MicroStationDGN.Application s_comApp;
		private Application App;
		private string[] AppCommandLine;
		private string[] AppParameters;
		private System.Windows.Forms.Timer AppLoadTimer;

		private AddInMain(System.IntPtr mdlDesc) : base(mdlDesc)
		{
			s_addin = this;
		}

		/// <summary>
		/// MicroStation calls this function to give your add-in a chance to initialize itself.
		/// </summary>
		/// <param name="commandLine">The unparsed command line used to start your add-in</param>
		protected override int Run(string[] commandLine)
		{
			s_comApp = Bentley.MicroStation.InteropServices.Utilities.ComApp;
			this.ReloadEvent += new Bentley.MicroStation.AddIn.ReloadEventHandler(AddInMain_ReloadEvent);
			AppCommandLine = commandLine;
			StartAppLoadTimer();
			return 0;
		}

		internal static Bentley.MicroStation.AddIn MyAddin
		{
			get
			{
				return s_addin;
			}
		}

		internal static Bentley.Interop.MicroStationDGN.Application ComApp
		{
			get
			{
				return s_comApp;
			}
		}

		private void AddInMain_ReloadEvent(Bentley.MicroStation.AddIn sender, Bentley.MicroStation.AddIn.ReloadEventArgs eventArgs)
		{
			AppCommandLine = eventArgs.CommandLine;
			StartAppLoadTimer();
		}

		protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
		{
			// When UnloadAllowed is false, the response code goes to the base handler unchanged.
			if (UnloadAllowed)
			{
				eventArgs.ResponseCode = AddIn.UnloadingEventArgs.Response.Unload;
			}
			base.OnUnloading(eventArgs);	
		}

		private void StartAppLoadTimer()
		{
			// Each call builds a new timer, so a reload gets its own timer instead of reusing the
			// stopped one.
			AppLoadTimer = new System.Windows.Forms.Timer();
			AppLoadTimer.Interval = 50;
			AppLoadTimer.Tick += new EventHandler(AppLoadTimer_Tick);
			AppLoadTimer.Start();
		}

		private void AppLoadTimer_Tick(object sender, EventArgs e)
		{
			AppLoadTimer.Stop();
			AppLoad();
		}

		private void AppLoad()
		{
			try
			{
				// The third command-line token is a comma list. For "123456,1" the handle becomes
				// 123456, and RunningAsInitApp turns true because the second item is not "0".
				AppParameters = AppCommandLine[2].Split(',');
				if (AppParameters[1] != "0") RunningAsInitApp = true;
				MessagingHandle = (IntPtr)long.Parse(AppParameters[0]);
				// A zero handle counts as a failure and goes to the catch below.
				if (MessagingHandle == (IntPtr)0) throw new Exception();
				App = new Application();
				App.AddIn = this;
				BRIVABEX.Helpers.AssemblyHelper assemblyHelper = new BRIVABEX.Helpers.AssemblyHelper();
				App.AssemblyLocation = assemblyHelper.GetAssembly().Location;
				System.IO.FileInfo fi = new System.IO.FileInfo(App.AssemblyLocation);
				App.AssemblyFolderPath = fi.DirectoryName;
				App.AssemblyFolderPath = App.AssemblyFolderPath.Trim();
				App.AssemblyFolderPath = App.AssemblyFolderPath.Replace("/", "\\");
				// Normalises the folder so file names can be appended: "C:/x/bin" becomes
				// "C:\x\bin\", and an empty path stays empty.
				if (App.AssemblyFolderPath != "" && !App.AssemblyFolderPath.EndsWith("\\")) App.AssemblyFolderPath += "\\";
				App.Startup();
			}
			catch (Exception ex)
			{
				try
				{
					// The message box and the unload call share their own try, so nothing thrown
					// here escapes the timer tick.
					MessageBox.Show(ex.Message);
					App.UnloadMdlApp();
				}
				catch { }
			}
		}
	}
}
