// Stand-in for Autodesk.Civil.Runtime.CorridorError: the error numbers a subassembly records on the corridor
// state. Parts also cast their own numbers (vbObjectError + n) to it; those print as their number.
namespace Autodesk.Civil.Runtime
{
    public enum CorridorError
    {
        Error = 1,
        Warning,
        WarningMessage,
        User,
        DesignError,
        IOError,
        InvalidValueForParameter,
        NoSuchPoint,
        SADefinitionError,
        ScanCorrupt,
        StopCalculation,
        StringParameterException,
        SubassemblyError,
        SubassemblyErrorG,
        SurfaceTargetIsMissing,
        TargetNotFound,
        TargetsFailed,
        User1,
        TargetNotFound2,
        InvalidValueForParameter2,
        SubassemblyErrorG0,
    }
}
