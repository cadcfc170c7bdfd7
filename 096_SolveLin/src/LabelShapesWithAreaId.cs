namespace SolveLin
{
    using System;
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.Elements;
    using Bentley.DgnPlatformNET.DgnEC;
    using Bentley.MstnPlatformNET;

    /// <summary>
    /// MdlTaskID is the task name the host uses to load and address this add-in.
    /// </summary>
    [AddIn(MdlTaskID = "LabelShapesWithAreaId")]
    internal sealed class LabelShapesWithAreaId : AddIn
    {
        internal static LabelShapesWithAreaId LabelShapesWithAreaIdAddIn { get; private set; }

        private LabelShapesWithAreaId(IntPtr mdlDesc) : base(mdlDesc)
        {
            // Static handle to the single loaded instance, set in the constructor so it is
            // available before Run executes.
            LabelShapesWithAreaIdAddIn = this;
        }

        /// <summary>
        /// AddIn entry point
        /// </summary>
        /// <param name="commandLine"> String array of command line parameters</param>
        /// <returns> An integer that describes the success of running the AddIn </returns>
        protected override int Run(String[] commandLine)
        {
            // Handlers are attached on each call to Run; if Run ran twice on one instance, each
            // handler would be attached twice and fire twice.
            this.ReloadEvent += new ReloadEventHandler(LabelShapesWithAreaId_ReloadEvent);
            this.UnloadedEvent += new UnloadedEventHandler(LabelShapesWithAreaId_UnloadedEvent);
            // Zero signals successful start-up to the host.
            return 0;
        }

        /// <summary>
        /// An event hander that iss fired when the ustation is re-loaded
        /// </summary>
        private void LabelShapesWithAreaId_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
        {
        }

        /// <summary>
        /// An event hander that iss fired when the ustation is closed/unloaded
        /// </summary>
        private void LabelShapesWithAreaId_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
        {

        }
    }
}
