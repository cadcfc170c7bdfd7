/*
 * An 8-byte native-layout value holding raw storage, whose Copy passes its own address to a native
 * routine.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley
{
    [NativeCppClass, StructLayout(LayoutKind.Sequential, Size = 8)]
    unsafe struct WString
    {
        public static void Copy(WString* pThis) { Module1.aso(pThis); }

        private long m_storage;
    }
}
