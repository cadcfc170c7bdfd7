using System;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;

namespace SummaryReportsManagerCE {
  /// <summary>
  /// AddIn that loads and runs using the key-in SUMMARYREPORTSMANAGERCE
  /// </summary>
  [AddIn(MdlTaskID = "SummaryReportsManagerCE")]
  public class SummaryReportsManagerAddIn : AddIn {

    /// <summary>
    /// Set by both the constructor and Run, so it refers to the most recently constructed or run
    /// instance.
    /// </summary>
    public static SummaryReportsManagerAddIn Addin;
    /// <summary>AddIn constructor. This constructor is called when the AddIn is first loaded. C# AddIns may not present a UI during this call, since Microstation's resource file
    /// for this Task has not yet been loaded and flagged as active. See also the Run() method
    /// </summary>
    /// <param name="mdlDesc">[in] MDL Descriptor that refrences this assembly</param>
    public SummaryReportsManagerAddIn(IntPtr mdlDesc) : base(mdlDesc) {
      Addin = this;
    }

    /// <summary>
    /// Used to return an instance of itself
    /// </summary>
    /// <returns>itself</returns>
    internal static SummaryReportsManagerAddIn Instance() {
      // Returns null until the constructor has run.
      return Addin;
    }

    /// <summary>
    /// This method is called after the Microstation's MDL task resource file has been loaded and flagged active. It is generally called immediately after this assembly
    /// is loaded [see AddIn::AddIn()], except for the case where Microstation is under heavy load or otherwise busy. You may display UI in this method.
    /// </summary>
    /// <param name="commandLine">Command line [similar to Console apps]</param>
    /// <returns>Return zero on success, non-zero on failure</returns>
    protected override int Run(String[] commandLine) {
      // Reassigned here as well, since the constructor may run well before Run when MicroStation
      // is busy.
      Addin = this;
      // Handlers are attached in Run rather than the constructor; if Run executes more than once,
      // each call adds another subscription.
      this.ReloadEvent += new ReloadEventHandler(this.ItemInstanceCollector_ReloadEvent);
      this.UnloadedEvent += new UnloadedEventHandler(this.ItemInstanceCollector_UnloadedEvent);
      return 0;
    }
    //---------------------------------------------------------------------------------------
    void ItemInstanceCollector_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
    {

    }

    //---------------------------------------------------------------------------------------
    void ItemInstanceCollector_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
    {

    }

    //---------------------------------------------------------------------------------------
    protected override void OnUnloading(AddIn.UnloadingEventArgs eventArgs)
    {
      // Keeps the base unloading behaviour; any cleanup added here should come before this call.
      base.OnUnloading(eventArgs);
    }
  }
}
