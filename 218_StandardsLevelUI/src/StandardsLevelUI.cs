using System;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;
using System.Diagnostics;
using Bentley.MicroStation.Win.StandardsLevelsUI;

namespace StandardsLevelUI
{
	[AddIn(MdlTaskID = "StandardsLevelUI")]
	internal sealed class StandardsLevelUI : AddIn
	{
        internal static StandardsLevelUI MicroStationAddin { get; private set; }

        #region StandardsLevelUI (Constructor)

         //<summary>Constructor.  Initialize any fields here.  Do NOT do anything that interacts with MicroStation in this function.</summary>
         //<param name="mdlDesc">The MDL descriptor. Captured by AddInAttribute at runtime and passed here for initializing the base class.</param>
         private StandardsLevelUI (System.IntPtr mdlDesc) : base (mdlDesc)
         {
            // Records the single instance so static key-in handlers can reach it through
            // Instance(). It stays null until MicroStation constructs the add-in.
            MicroStationAddin = this;
         }

        #endregion

        #region  Override Run

        //<summary>Called by MicroStation when the DLL is loaded as an AddIn for its initialization.  Process command line and setup event handling here if required.</summary>
        //<param name="commandLine">Argument list as passed on the MicroStation command line after the AddIn name. For example, given the command line, RunUserCode MyLib.dll a, b , c, the arguments passed will be a, b, c</param>
        //<return>0 if successful, 1 on error as AddIn initialization failure will cause MicroStation to fail to load the AddIn.</return>
        protected override int Run (String[] commandLine)
		{
			// Handlers are attached here, not in the constructor, because the constructor must not
			// interact with MicroStation. Returning 0 reports success; a failure would stop the
			// add-in from loading.
			this.ReloadEvent += this.ConnectProjectTemplate_ReloadEvent;
            this.UnloadedEvent += ConnectProjectTemplate_UnloadedEvent;
			return 0;
		}//end Run

		// *****************************************************************************

		private void ConnectProjectTemplate_ReloadEvent (AddIn sender, AddIn.ReloadEventArgs eventArgs)
		{
			// This is an unloading/loading operation. Actions to take before the MDL application is reloaded, if any, go here
		}//end ConnectProjectTemplate_ReloadEvent

		// *****************************************************************************
        
		private void ConnectProjectTemplate_UnloadedEvent (AddIn sender, AddIn.UnloadedEventArgs eventArgs)
		{
			// Code in this event handler is executed when the MDL application is unloaded, perform any necessary cleanup here
		}//end ConnectProjectTemplate_UnloadedEvent

        #endregion//Override methods here

        /// <summary>
        /// Returns the instance captured by the constructor, so a caller that runs before the
        /// add-in is constructed gets null.
        /// </summary>
        internal static StandardsLevelUI Instance()
        {
            return MicroStationAddin;
        }

        /// <summary>
        /// Installs a new instance of the level update tool, making it the active tool.
        /// </summary>
        internal void StartTool()
        {
            // Create and invoke the tool, that is, 'switch to the tool'
            Bentley.MicroStation.Win.StandardsLevelsUI.LevelUpdateSetTool.InstallNewInstance();
        }

        /// <summary>
        /// Adds no behavior and leaves unloading entirely to the base class.
        /// </summary>
        protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }

    } // End Sclass
} // End namespace
