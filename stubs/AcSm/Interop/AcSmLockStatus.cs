// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.Common.AcSmLockStatus, compiled into
// the part (215) that names it: a sheet-set database's lock (bit values).
namespace Autodesk.AutoCAD.Interop.Common
{
    public enum AcSmLockStatus
    {
        AcSmLockStatus_UnLocked = 0, AcSmLockStatus_Locked_Local = 1, AcSmLockStatus_Locked_Remote = 2,
        AcSmLockStatus_Locked_ReadOnly = 4, AcSmLockStatus_Locked_NotConnected = 8, AcSmLockStatus_Locked_AccessDenied = 16,
    }
}
