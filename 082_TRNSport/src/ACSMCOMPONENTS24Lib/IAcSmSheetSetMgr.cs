/*
 * COM interop manager that opens an AcSmDatabase from a file name marshalled as a BSTR, and closes
 * a database passed back to it.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS24Lib
{
    [ComImport]
    [Guid("FF31D373-6F52-4E66-AFA3-2547DA803079")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeIdentifier]
    public interface IAcSmSheetSetMgr
    {
        /// <summary>
        /// A caller that omits bFailIfAlreadyOpen passes true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AcSmDatabase OpenDatabase([In] [MarshalAs(UnmanagedType.BStr)] string filename, [In] bool bFailIfAlreadyOpen = true);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Close([In] [MarshalAs(UnmanagedType.Interface)] AcSmDatabase db);
    }
}
