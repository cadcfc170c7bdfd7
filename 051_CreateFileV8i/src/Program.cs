/*
 * Registers the add-in with MicroStation and keeps its instance and the COM application object in
 * static fields for the key-in code. The constructor stores the instance before Run can be called,
 * and Run caches the application and subscribes the reload and unload handlers. Until those steps
 * have run, Addin, Instance and ComApp return null.
 */
using System;

using Bentley.MicroStation;
using Bentley.MicroStation.InteropServices;
using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;
using System.Windows.Forms;

using CreateFileGUI;

namespace CreateFileV8i
{
    /// <summary>
    /// Entry point for application
    /// </summary>
    [AddIn(MdlTaskID = "CreateFileV8i", KeyinTree = "CreateFileV8i.Commands.xml")]
    internal sealed class Program : Bentley.MicroStation.AddIn  
    {
        /// <summary>
        /// Set by the constructor; Addin and Instance both return it, and CommandKeyin passes
        /// Instance when attaching the form.
        /// </summary>
        public static Program MSAddin = null;
        public static Bentley.Interop.MicroStationDGN.Application MSApp = null;
        private static FormCreateFile createFileGUI=null;
    
        private Program(System.IntPtr mdlDesc)
            : base(mdlDesc)
        {
            MSAddin = this;
        }
                
        protected override int Run ( string[] commandLine )
        {
             // Utilities.ComApp is the interop helper's application object; this class's ComApp
             // property returns the copy cached here.
             MSApp = Utilities.ComApp;
              
            ReloadEvent += new ReloadEventHandler(CreateFileV8i_ReloadEvent);
            UnloadedEvent += new UnloadedEventHandler(CreateFileV8i_UnloadedEvent);

            return 0;
        }

        internal static Program Addin
        {
            get
            {
                 return MSAddin;
            }
        }

        internal static Bentley.Interop.MicroStationDGN.Application ComApp
        {
            get
            {
                return MSApp;
            }
        }
        
        private void CreateFileV8i_ReloadEvent(Bentley.MicroStation.AddIn sender, ReloadEventArgs eventArgs)
        {
 
        }

        private void CreateFileV8i_UnloadedEvent(Bentley.MicroStation.AddIn sender, UnloadedEventArgs eventArgs)
        {

        }
               
        /// <summary>
        /// Called when the add-in has to be cleaned up.
        /// </summary>
        /// <param name="eventArgs">The EventArgs.</param>
        protected override void OnUnloading ( UnloadingEventArgs eventArgs )
        {
            base.OnUnloading( eventArgs );
        }

        /// <summary>
        /// Gets singleton add-in instance.
        /// </summary>
        /// <value>The instance.</value>
        internal static Program Instance
        {
            get
            {
                return MSAddin;
            }
        }
    }
}
