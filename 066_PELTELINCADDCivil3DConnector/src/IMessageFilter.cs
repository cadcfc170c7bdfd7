using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace PELTELIN.CADD.Civil3D.Connector
{
    /// <summary>
    /// Interface IMessageFilter
    /// </summary>
    [ComImport(), Guid("00000016-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMessageFilter
    {
        /// <summary>
        /// Methods the impl.
        /// </summary>
        /// <param name="dwCallType">Type of the dw call.</param>
        /// <param name="hTaskCaller">The h task caller.</param>
        /// <param name="dwTickCount">The dw tick count.</param>
        /// <param name="lpInterfaceInfo">The lp interface info.</param>
        /// <returns>System.Int32.</returns>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo);

        /// <summary>
        /// Methods the impl.
        /// </summary>
        /// <param name="hTaskCallee">The h task callee.</param>
        /// <param name="dwTickCount">The dw tick count.</param>
        /// <param name="dwPendingType">Type of the dw pending.</param>
        /// <returns>System.Int32.</returns>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType);

        /// <summary>
        /// Methods the impl.
        /// </summary>
        /// <param name="hTaskCallee">The h task callee.</param>
        /// <param name="dwTickCount">The dw tick count.</param>
        /// <param name="dwRejectType">Type of the dw reject.</param>
        /// <returns>System.Int32.</returns>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType);
    }
}
