/*
 * Starts a MicroStation add-in in two steps. Run and the reload event only store the command line
 * and arm a 50 ms timer that fires once. Its tick reads the messaging handle and the init-app flag
 * from the third argument, then builds the Application object with its assembly folder and starts
 * it. Any failure during that load asks MicroStation to quit.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace BRIVABEX
{
	[Bentley.MicroStation.AddInAttribute(MdlTaskID="BRIVABEX.Batch.net", KeyinTree="")]
	internal sealed class AddInMain : Bentley.MicroStation.AddIn
	{
		/// <summary>
		/// Set in the constructor so the static MyAddin property can reach the instance.
		/// </summary>
		private static BRIVABEX.AddInMain			s_addin;
		private static Bentley.Interop.MicroStationDGN.Application	s_comApp;

		private BRIVABEX.Application	App;
		private string[]					AppCommandLine;
		private string[]					AppParameters;
		private Timer						AppLoadTimer;

		internal IntPtr						MessagingHandle = (IntPtr) 0;
		internal bool						RunningAsInitApp;
		internal bool						UnloadAllowed;


		private AddInMain(System.IntPtr mdlDesc) : base(mdlDesc)
		{
			AddInMain.s_addin = this;
		}

		protected override int Run(string[] commandLine)
		{
			AddInMain.s_comApp = Bentley.MicroStation.InteropServices.Utilities.ComApp;

			this.ReloadEvent +=new Bentley.MicroStation.AddIn.ReloadEventHandler(this.AddInMain_ReloadEvent);

			AppCommandLine = commandLine;
			StartAppLoadTimer();

			return 0;
		}

		internal static Bentley.MicroStation.AddIn MyAddin
		{
			get {return AddInMain.s_addin;}
		}
		internal static Bentley.Interop.MicroStationDGN.Application ComApp
		{
			get {return AddInMain.s_comApp;}
		}

		private void AddInMain_ReloadEvent(Bentley.MicroStation.AddIn sender, Bentley.MicroStation.AddIn.ReloadEventArgs eventArgs)
		{
			AppCommandLine = eventArgs.CommandLine;
			StartAppLoadTimer();
		}

		protected override void OnUnloading(Bentley.MicroStation.AddIn.UnloadingEventArgs eventArgs)
		{
			eventArgs.ResponseCode = Bentley.MicroStation.AddIn.UnloadingEventArgs.Response.Ok;
			base.OnUnloading(eventArgs);
		}

		/// <summary>
		/// Each call makes a new timer, and the tick stops it first, so AppLoad runs once per Run
		/// or reload.
		/// </summary>
		private void StartAppLoadTimer()
		{
			AppLoadTimer = new Timer();
			AppLoadTimer.Interval = 50;
			AppLoadTimer.Tick += new System.EventHandler(AppLoadTimer_Tick);
			AppLoadTimer.Start();
		}
		private void AppLoadTimer_Tick(object sender, System.EventArgs e)
		{
			AppLoadTimer.Stop();
			AppLoad();
		}

		private void AppLoad()
		{
			try
			{
				// The third argument holds comma-separated values: for "123456,1", "123456"
				// becomes the messaging handle and "1" (anything but "0") sets RunningAsInitApp.
				AppParameters = AppCommandLine[2].Split(',');

				if (AppParameters[1] != "0")
					RunningAsInitApp = true;

				MessagingHandle = (IntPtr) long.Parse(AppParameters[0]);
				// A zero handle is handled like a parse failure: control goes to the catch, which
				// quits MicroStation.
				if (MessagingHandle == (IntPtr) 0)
					throw new Exception();
				
				App = new BRIVABEX.Application();
				App.AddIn = this;

				BRIVABEX.Helpers.AssemblyHelper addin_assembly = new BRIVABEX.Helpers.AssemblyHelper();
				App.AssemblyLocation = addin_assembly.GetAssembly().Location;
				FileInfo addin_assembly_file = new FileInfo(App.AssemblyLocation);
				App.AssemblyFolderPath = addin_assembly_file.DirectoryName;
								
				// The folder is trimmed and given backslashes with one trailing backslash, e.g.
				// "C:/x/bin" becomes "C:\x\bin\", so file names can be appended directly.
				App.AssemblyFolderPath = App.AssemblyFolderPath.Trim();
				App.AssemblyFolderPath = App.AssemblyFolderPath.Replace("/","\\");
				if (App.AssemblyFolderPath != "" && !App.AssemblyFolderPath.EndsWith("\\"))
					App.AssemblyFolderPath += "\\";

				App.Startup();
			}
			catch
			{
				try
				{
					BRIVABEX.AddInMain.ComApp.Quit();
				}
				catch
				{
				}
			}
		}
	}
}
