/*
 * Registers the MicroStation add-in under its task ID and keeps the running instance in a static
 * field, which Instance() returns. Both the constructor and Run store it, so it is set once the
 * platform builds the add-in. Run then subscribes empty reload and unload handlers and returns 0.
 */
using System;
using Bentley.MstnPlatformNET;

namespace MELTARAQuantityReportsConverter;

/// <summary>AddIn to call</summary>
[AddIn(MdlTaskID = "MELTARAQuantityReportsConverter")]
internal class QuantityReportsConverterAddIn : AddIn
{
    /// <summary>
    /// Stays null until the platform constructs the add-in.
    /// </summary>
    public static QuantityReportsConverterAddIn Addin;

    /// <summary>AddIn constructor method</summary>
    /// <param name="mdlDesc">Environment of the new MDL application.</param>
    public QuantityReportsConverterAddIn(IntPtr mdlDesc)
        : base(mdlDesc)
    {
        Addin = this;
    }

    internal static QuantityReportsConverterAddIn Instance()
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

    private void ItemInstanceCollector_ReloadEvent(AddIn sender, ReloadEventArgs eventArgs)
    {
    }

    private void ItemInstanceCollector_UnloadedEvent(AddIn sender, UnloadedEventArgs eventArgs)
    {
    }

    protected override void OnUnloading(UnloadingEventArgs eventArgs)
    {
        // Passes unloading on to the base AddIn so the platform's own handling still runs.
        base.OnUnloading(eventArgs);
    }
}
