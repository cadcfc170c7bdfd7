/*
 * COM interop declaration that adds to IAcSmPersist one call, which returns the component's type
 * name marshalled as a BSTR string.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ACSMCOMPONENTS24Lib
{
    [ComImport]
    [Guid("50348BBF-D25A-4D6B-96AD-325E35219313")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeIdentifier]
    public interface IAcSmComponent : IAcSmPersist
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTypeName();
    }
}
