/*
 * MicroStation add-in entry class registered under the task ID LevelAddEdit. It keeps a static
 * reference to its own instance and subscribes to its reload and unload events when Run is called.
 */
using System;
using Bentley.MstnPlatformNET;

namespace LevelAddEdit
{
    [AddInAttribute(MdlTaskID = "LevelAddEdit")]
    public class LevelAddEditAddin : AddIn
    {
        /// <summary>
        /// Set in the constructor and again in Run, so Instance() returns null until the platform
        /// has constructed the add-in.
        /// </summary>
        public static LevelAddEditAddin Addin = null;
        public LevelAddEditAddin(IntPtr mdlDesc) : base(mdlDesc)
        {
            LevelAddEditAddin.Addin = this;
        }

        internal static LevelAddEditAddin Instance()
        {
            return (LevelAddEditAddin.Addin);
        }

        protected override int Run(string[] commandLine)
        {
            Addin = this;
            this.ReloadEvent += new AddIn.ReloadEventHandler(ItemInstanceCollector_ReloadEvent);
            this.UnloadedEvent += new AddIn.UnloadedEventHandler(ItemInstanceCollector_UnloadedEvent);
            return 0;
        }
        private void ItemInstanceCollector_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {
        }
        private void ItemInstanceCollector_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
        {
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
            
        }

    

    }
}
