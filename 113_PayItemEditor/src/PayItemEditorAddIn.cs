using Bentley.MstnPlatformNET;
using System;

namespace PayItemEditor
{
 [AddIn(MdlTaskID = "PayItemEditor")]
    public class PayItemEditorAddIn : AddIn
    {
        /// <summary>
        /// The only instance of the Addin.
        /// </summary>
        public static PayItemEditorAddIn Addin;

        /// <summary>
        /// The host builds the add-in through this constructor, which sets the shared instance
        /// before Run is called.
        /// </summary>
        public PayItemEditorAddIn(IntPtr mdlDesc)
           : base(mdlDesc)
        {
            Addin = this;
        }

        /// <summary>
        /// Gets the only instance of the AddIn class for this application.
        /// </summary>         
        /// <returns>
        /// The AddIn instance.
        /// </returns>
        internal static PayItemEditorAddIn Instance()
        {
            return Addin;
        }

        /// <summary>
        /// Run sets the shared instance again and subscribes to reload and unload events, returning
        /// zero.
        /// </summary>
        protected override int Run(String[] commandLine)
        {
            Addin = this;
            ReloadEvent += new ReloadEventHandler(ItemInstanceCollector_ReloadEvent);
            UnloadedEvent += new UnloadedEventHandler(ItemInstanceCollector_UnloadedEvent);

            return 0;
        }

        /// <summary>
        /// Reload and unload handlers do nothing at present, so these events have no effect.
        /// </summary>
        void ItemInstanceCollector_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
        {

        }
        void ItemInstanceCollector_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
        {
        }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
        {
            base.OnUnloading(eventArgs);
        }
    }
}
