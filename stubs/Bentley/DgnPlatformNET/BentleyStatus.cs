// Stand-in for the host's status values Bentley.DgnPlatformNET.BentleyStatus (216_Signals and 099_BraviLia compare the
// complex-shape builder's results with them): the stand-in's builders give StatusInt, so the names are its values.
namespace Bentley.DgnPlatformNET
{
    public static class BentleyStatus
    {
        public const StatusInt Success = StatusInt.Success;
        public const StatusInt Error = StatusInt.Error;
    }
}
