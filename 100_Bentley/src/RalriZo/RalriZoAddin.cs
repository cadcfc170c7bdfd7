/*
 * Defines a MicroStation add-in registered under an MDL task ID. Its constructor stores the
 * instance in a static property, and its Run entry point attaches reload and unload handlers whose
 * bodies are empty. Its unloading override passes straight to the base class. Four public classes
 * without members follow.
 */
using System;
using System.Windows.Forms;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET;

namespace RalriZo
    {
    [AddInAttribute(MdlTaskID = "RalriZo")]
    internal sealed class RalriZo : Bentley.MstnPlatformNET.AddIn
        {
        #region static fields defined for use by internal components of this assembly
        // the singleton MicroStation addin
        internal static RalriZo MicroStationAddin { get; private set; }

        // resource manager, used to retrieve localized language strings
        static System.Resources.ResourceManager resourceManager
            {
            // Returns the generated resources' manager on each access instead of caching it.
            get { return global::RalriZo.Properties.Resources.ResourceManager; }
            }
        #endregion

        #region constructor
        /// <summary>
        /// The descriptor handle goes to the base AddIn, then the instance replaces any value
        /// already in the static property.
        /// </summary>
        RalriZo(System.IntPtr mdlDesc) : base (mdlDesc)
            {
            MicroStationAddin = this;
            }

        #endregion

        #region protected override int Run(string[] commandLine)
        /// <summary>
        /// Entry point for the addin.
        /// </summary>
        /// <param name="commandLine">The set of command tokens used to launch this component.</param>
        protected override int Run(string[] commandLine)
            {
            // Each call to Run attaches these handlers again, since += adds another delegate.
            ReloadEvent += RalriZo_ReloadEvent;
            UnloadedEvent += RalriZo_UnloadedEvent;

            return 0;
            }
        #endregion

        #region ReloadEvent & UnloadedEvent
        void RalriZo_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
            {
            }

        void RalriZo_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
            {
            }
        #endregion

        #region protected override void OnUnloading(UnloadingEventArgs eventArgs)
        protected override void OnUnloading(UnloadingEventArgs eventArgs)
            {
            // Keeps the base class's unloading behaviour running.
            base.OnUnloading(eventArgs);
            }
        #endregion
        }
    /// <summary>
    /// Declares no members, so instances carry no data.
    /// </summary>
    public class DgnFileObject
    {
    }
    public class ModelObject
    {
    }
    public class ReferenceObject
    {
    }
    public class RasterObject
    {
    }
}
