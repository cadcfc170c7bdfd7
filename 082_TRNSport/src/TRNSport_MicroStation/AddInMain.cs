using System;

using Bentley.MicroStation;

using BentleyM = Bentley.MicroStation;
using MSDGN = Bentley.Interop.MicroStationDGN;
using System.IO;
using TRNSport;
using TRNSport_Microstation;

namespace TRNSport_MicroStation
{
	/// <summary>
	///  Addin entry point
	/// </summary>
	[AddIn(MdlTaskID = "Peltelin.TRNSport", KeyinTree = "")]
	internal sealed class AddInMain : AddIn
	{
		/// <summary>
		/// Internal object to make our application and Sub librarys can access to MicroStation properies and methods(such as Paint.cs)
		/// </summary>
		static AddInMain s_addin = null;

		/// <summary>
		/// Internal object to make our application and Sub librarys can access to MicroStation properies and methods(such as Paint.cs)
		/// </summary>
		static MSDGN.Application s_comApp;

		#region Addin creation and initialization

		/// <summary>
		/// Keeps the single instance so the static MyAddin can return it.
		/// </summary>
		private AddInMain(IntPtr mdlDesc) : base(mdlDesc)
		{
			s_addin = this;
		}

		/// <summary>
		/// AddIn entry point. called when the dll is loaded
		/// NOTE:This method is executed with a Read/Write State. 
		/// The MicroStation state changes to Read-only after this method has completed.
		/// </summary>
		protected override int Run(string[] commandLine)
		{
			//Setup static COM object
			s_comApp = Bentley.MicroStation.InteropServices.Utilities.ComApp;

			//Subscribe to events
			ReloadEvent += new AddIn.ReloadEventHandler(AddInMain_ReloadEvent);
			UnloadedEvent += new AddIn.UnloadedEventHandler(AddInMain_UnloadedEvent);

			BRIVABEX.Helpers.AssemblyHelper ah = new BRIVABEX.Helpers.AssemblyHelper();
			MainForm.AssemblyLocation = ah.GetAssembly().Location;
			FileInfo fi = new FileInfo(MainForm.AssemblyLocation);
			MainForm.AssemblyFolderPath = fi.DirectoryName;
			// The assembly location and folder are set before the form is shown, so the form can
			// use them while it loads.
			MainForm.ShowForm(this);
			return 0;
		}


		#endregion Addin init
		#region Externally available addin state
		/// <summary>
		/// Return a reference to AddIn object.
		/// </summary>
		/// <returns></returns>
		internal static BentleyM.AddIn MyAddin
		{
			get
			{
				return (BentleyM.AddIn)s_addin;
			}
		}

		/// <summary>
		/// Return a reference to the main MicroStation application COM object.
		/// </summary>
		/// <returns></returns>
		internal static MSDGN.Application ComApp
		{
			get
			{
				return s_comApp;
			}
		}
		#endregion Externally available addin state

		#region Event handlers (sample)

		/// <summary>
		/// A reload shows the main form again instead of running Run a second time.
		/// </summary>
		private void AddInMain_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
		{
			MainForm.ShowForm(this);
		}

		private void AddInMain_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
		{
		}

		/// <summary>
		/// The main form is closed before the base unloading runs, so it is not left open after the
		/// add-in is unloaded.
		/// </summary>
		protected override void OnUnloading(UnloadingEventArgs eventArgs)
		{
			MainForm.CloseForm();
			base.OnUnloading (eventArgs);
		}


		#endregion Event handlers (sample)

	}
}
