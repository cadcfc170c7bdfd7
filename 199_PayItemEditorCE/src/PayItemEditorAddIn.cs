/*
 * Registers the add-in with the host and keeps the loaded instance in a static field, which both
 * the constructor and Run set, so other code can reach it through Instance. Run also subscribes
 * the reload and unload handlers and returns 0.
 */
using Bentley.MstnPlatformNET;
using System;

namespace PayItemEditorCE
{
    [AddIn(MdlTaskID = "PayItemEditorCE")]
    public class PayItemEditorAddIn: AddIn
    {
        /// <summary>
        /// Public and writable, so callers can reach it without Instance; it stays null until the
        /// host constructs the add-in.
        /// </summary>
        public static PayItemEditorAddIn Addin;
        public PayItemEditorAddIn(IntPtr mdlDesc) : base(mdlDesc)
        {
            Addin = this;
        }
        internal static PayItemEditorAddIn Instance()
        {
            return Addin;
        }

        protected override int Run(string[] commandLine)
        {
            Addin = this;
            ReloadEvent += ItemInstanceCollector_ReloadEvent;
            UnloadedEvent += ItemInstanceCollector_UnloadedEvent;

            return 0;
        }

        private void ItemInstanceCollector_ReloadEvent(AddIn sender,
                                                                ReloadEventArgs eventArgs)
        {

        }

        private void ItemInstanceCollector_UnloadedEvent(AddIn sender,
                                                                    UnloadedEventArgs eventArgs)
        {

        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }

}
