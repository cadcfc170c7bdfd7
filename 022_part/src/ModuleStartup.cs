// The other half of this mixed-mode assembly's module class: the start-up state Module1.cs reads and writes, and
// the C runtime start-up steps and native callbacks it calls, declared without bodies (the native image and its C
// runtime are not in the tree).
using System.Runtime.CompilerServices;
using System.Security;
using CrtImplementationDetails;

internal unsafe partial class Module1
{
    /// <summary>
    /// FixedAddressValueType keeps each static field it marks at one address for that field's whole
    /// lifetime, so a pointer taken to the field stays valid.
    /// </summary>
    [FixedAddressValueType]
    internal static bool dg;
    [FixedAddressValueType]
    internal static bool di;
    [FixedAddressValueType]
    internal static int dj;
    [FixedAddressValueType]
    internal static bool dl;
    [FixedAddressValueType]
    internal static bool dp;
    /// <summary>
    /// A pointer to a function pointer of type delegate*&lt;void&gt;, which takes no arguments and
    /// returns nothing; ef below has the same type.
    /// </summary>
    [FixedAddressValueType]
    internal static delegate *<void>* eb;
    [FixedAddressValueType]
    internal static ulong ec;
    [FixedAddressValueType]
    internal static delegate *<void>* ef;
    internal static uint __scrt_native_dllmain_reason;
    internal static __scrt_native_startup_state __scrt_current_native_startup_state;

    /// <summary>
    /// Each extern here has no managed body. MethodImplOptions.Unmanaged makes the call run
    /// unmanaged code, and PreserveSig passes the return value through unchanged, with no HRESULT
    /// rewriting.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern int ek(DTMFeatureIDCallbackForwarder* p0, long p1, long p2, int p3, DTMFeatureType p4, long p5);

    /// <summary>
    /// SuppressUnmanagedCodeSecurity skips the runtime's stack walk for unmanaged-code permission
    /// on each call.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern int en(DTMBrowseDynamicFeatureCallbackForwarder* p0, DTMFeatureType p1, long p2, long p3, Bentley.DPoint3d* p4, ulong p5, void* p6);

    /// <summary>
    /// MarshalAs(U1) reads the native result as a single byte, where zero is false and any other
    /// value is true. Without it, a bool return would be read as the four-byte Win32 BOOL.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static extern bool fu();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static extern bool fv();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void fy();

    /// <summary>
    /// The caller must keep the LanguageSupport value at a fixed address for the length of the
    /// call.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void gm(LanguageSupport* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void gp();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hb(object p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern object hc();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hd();

    /// <summary>
    /// These two callbacks also have no body here, so their behaviour is set entirely by the
    /// unmanaged code they run.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void _app_exit_callback();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void _exit_callback();
}

namespace CrtImplementationDetails
{
    /// <summary>A type of this assembly, so the module class can find its own module.</summary>
    internal static class ThisModule
    {
    }
}
