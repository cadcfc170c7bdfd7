/*
 * Declares COM interop types for a sheet set database: a lock status enumeration and an interface,
 * derived from IAcSmComponent, that exposes locking calls at fixed vtable positions.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS25Lib
{
    [Guid("2223D95C-E397-4D4F-89D0-F9E7318E55FA")]
    public enum AcSmLockStatus
    {
        AcSmLockStatus_UnLocked = 0,
        AcSmLockStatus_Locked_Local = 1,
        AcSmLockStatus_Locked_Remote = 2,
        AcSmLockStatus_Locked_ReadOnly = 4,
        AcSmLockStatus_Locked_NotConnected = 8,
        AcSmLockStatus_Locked_AccessDenied = 16,
    }
    [ComImport]
    [Guid("17162FCB-39F8-4641-BDAC-F585A1108381")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAcSmDatabase : IAcSmComponent
    {
        /// <summary>
        /// Reserves the vtable slots ahead of LockDb so the three methods below bind to their
        /// correct COM slots; their order must not change.
        /// </summary>
        [SpecialName]
        void _VtblGap1_22();

        void LockDb([MarshalAs(UnmanagedType.IUnknown), In] object pObject);

		void UnlockDb([MarshalAs(UnmanagedType.IUnknown), In] object pObject, [In] bool bCommit = true);

        AcSmLockStatus GetLockStatus();

    }

}
