/*
 * Registers the add-in under its MDL task ID and exposes the running instance through the static
 * Addin field, which both the constructor and Run set. Run also subscribes reload and unload
 * handlers, whose bodies take no action, and returns 0.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Common;
using System.Windows.Forms;

namespace MSCETakeoffManager
{
    [AddIn(MdlTaskID = "MSCETakeoffManager")]
    public sealed class MSCETakeoffManager : AddIn
    {
        /// <summary>
        /// Holds the most recently constructed instance; Instance() returns null until a
        /// constructor has run.
        /// </summary>
        public static MSCETakeoffManager Addin;

        internal static MSCETakeoffManager Instance()
        {
            return Addin;
        }

        public MSCETakeoffManager(System.IntPtr mdlDesc)
            : base(mdlDesc)
        {
            Addin = this;
        }
        
        protected override int Run(string[] commandLine)
        {
            Addin = this;
            this.ReloadEvent += ItemInstanceCollector_ReloadEvent;
            this.UnloadedEvent += ItemInstanceCollector_UnloadedEvent;
            return 0;
        }

        private void ItemInstanceCollector_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
            
        }

        private void ItemInstanceCollector_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {
           
        }

        protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }
}
