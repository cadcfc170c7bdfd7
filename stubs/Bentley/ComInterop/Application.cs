// Stand-in for the host's COM application interface under the interop's older namespace (MicroStationDGN.Application);
// Bentley.Interop.MicroStationDGN.Application implements it, so both names reach the same stand-in object. It is the
// automation interface _Application as well.
namespace MicroStationDGN
{
    /// <summary>
    /// Its coclass is the stand-in's application class, so VB's `New MicroStationDGN.Application()` (and C#'s new) makes
    /// one, as the interop's coclass does.
    /// </summary>
    [System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("DD0B3F5A-E246-4944-A3F8-EB55FE7C8CAC"),
     System.Runtime.InteropServices.CoClass(typeof(Bentley.Interop.MicroStationDGN.Application))]
    public interface Application : _Application
    {
        DesignFile OpenDesignFileForProgram(string DesignFileName, bool ReadOnly);
        CadInputQueue CadInputQueue { get; }
        ModelReference ActiveModelReference { get; }
        Workspace ActiveWorkspace { get; }
        CommandState CommandState { get; }
        void SetCExpressionValue(string Expression, object NewValue, string MdlApplication = "");
    }
}
