/*
 * Declares a COM-imported interface with one method that takes an element and returns an element
 * enumerator, both marshalled as COM interfaces.
 */
namespace MicroStationDGN
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("729F5596-AF9D-4774-A06E-05116295496A"), TypeLibType(0x10c0), ComImport]
    public interface _SmartSolid
    {
        /// <summary>
        /// No managed body exists; the runtime forwards calls to the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020008)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ElementEnumerator ConvertToSmartSolidElement([MarshalAs(UnmanagedType.Interface), In] _Element elem);
    }
}
