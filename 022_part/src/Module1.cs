/*
 * Supports loading and unloading a C++ module and declares the native functions it calls. Native
 * entry points are extern methods, and small wrappers forward native callbacks (el, eo) and
 * destructor calls (eq, es, fk) to them. Several groups of GCHandle helpers let a native struct
 * own a managed object: its first eight bytes hold a handle that is allocated empty, given a
 * target, read back with a cast, and finally freed and zeroed. gu runs loading, counts successful
 * loads in dj, and turns any failure into a ModuleLoadException carrying the message held in the
 * ap slot. gq and gr undo that count on unload or failure, go resets the native startup state, and
 * hf/hg keep a nesting count that the at-exit list initializers depend on.
 */
using Bentley.RalmeNo.TerrainModel;
using Bentley.Bstdcxx;
using Bentley.Cif.LinearGeometry;
using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.TerrainModel;
using CrtImplementationDetails;
using std;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

internal unsafe partial class Module1
{

    /// <summary>
    /// Works as a once-only latch: gq swaps it from 0 to 1 atomically so its unload work runs at
    /// most once, and ga sets it back to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int db;
    /// <summary>
    /// Reset to Progress.Never by gd; df, dn and dq below follow the same pattern with gf, gc and
    /// ge.
    /// </summary>
    [FixedAddressValueType]
    internal static Progress dd;
    [FixedAddressValueType]
    internal static Progress df;
    /// <summary>
    /// gq does no work while this is 0; fz sets it to 0.
    /// </summary>
    [FixedAddressValueType]
    internal static int dk;
    /// <summary>
    /// Cleared by gb.
    /// </summary>
    [FixedAddressValueType]
    internal static bool dm;
    [FixedAddressValueType]
    internal static Progress dn;
    [FixedAddressValueType]
    internal static Progress dq;
    /// <summary>
    /// End of the app-domain exit list; _initatexit_app_domain makes it equal to the begin pointer,
    /// so begin == end means no entries have been added.
    /// </summary>
    [FixedAddressValueType]
    internal static delegate *<void>* __onexitend_app_domain;
    /// <summary>
    /// Raw GCHandle value: gz turns it back into a handle when non-null, and ha sets it to null
    /// before handing a new object to hb.
    /// </summary>
    [FixedAddressValueType]
    internal static void* ed;
    /// <summary>
    /// Nesting count kept by hf (increment) and hg (decrement; hd runs when it reaches 0).
    /// </summary>
    [FixedAddressValueType]
    internal static int ee;
    /// <summary>
    /// Capacity of the app-domain exit list in entries: 32 slots of 8-byte pointers fit the
    /// 256-byte block.
    /// </summary>
    [FixedAddressValueType]
    internal static ulong __exit_list_size_app_domain;
    /// <summary>
    /// Start of the app-domain exit list, stored in the form returned by EncodePointer rather than
    /// as a plain address.
    /// </summary>
    [FixedAddressValueType]
    internal static delegate *<void>* __onexitbegin_app_domain;

    /// <summary>
    /// Reverses EncodePointer within the same process, which is needed to turn the encoded
    /// exit-list pointers back into usable addresses.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SuppressUnmanagedCodeSecurity]
    public static extern void* DecodePointer(void* _Ptr);

    /// <summary>
    /// The at-exit initializers pass each newly allocated exit-list block through this before
    /// storing it.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    public static extern void* EncodePointer(void* _Ptr);

    /// <summary>
    /// The extern methods from here on have native bodies (MethodImplOptions.Unmanaged) and take
    /// raw pointers as-is; bool parameters and results marked U1 cross as a single byte.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern exception* hl(exception* p0, exception* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hm(exception* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hn(logic_error* p0);

    /// <summary>
    /// fk calls this with a size of 8 when bit 0 of its flags is set.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void delete(void* p0, ulong p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool ho(Bentley.y* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern IDTM* hp(Bentley.y* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hq(Bentley.y* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.y* hr(Bentley.y* p0, IDTM* p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern ulong hs(z* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.h* ht(z* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.h* hu(z* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hv(z* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern w* hw(w* p0, w* p1);

    /// <summary>
    /// Called by eq after reinterpreting a w* as aa*.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hx(aa* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern x* hy(x* p0, x* p1);

    /// <summary>
    /// Called by es after reinterpreting an x* as af*.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void hz(af* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool ia(Bentley.h* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.PolyfaceHeader* ib(Bentley.h* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int ig(BcDTM* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern DTMStatusInt ih(BcDTM* p0, DTMFeatureType p1, double p2, [MarshalAs(UnmanagedType.U1)] bool p3, DTMFenceType p4, DTMFenceOption p5, Bentley.DPoint3d* p6, int p7, x* p8, void* p9);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool ii(IDTM* p0, Bentley.Transform* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern BcDTM* ij(IDTM* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern DTMStatusInt ik(BcDTM* p0, Bentley.y* p1, Bentley.Transform* p2);

    /// <summary>
    /// fk calls this before the optional delete, so it runs whether or not the memory is released.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void il(Bentley.h* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern Bentley.h* im(Bentley.h* p0, BcDTM* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern z* io(z* p0, BcDTM* p1, i* p2, i* p3);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void ip(i* p0, double* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern double* iq(i* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern double* ir(i* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void it(i* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.j* iu(Bentley.j* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern i* iv(i* p0, Bentley.j* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int iw(Bentley.DPoint3d* p0, int p1, double p2, double p3);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.DPoint3d* ix(e* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void iy(e* p0, ulong p1, Bentley.DPoint3d p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.g* iz(Bentley.g* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int ja(BcDTM* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jb(BcDTM* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jc(BcDTM* p0, long p1, int p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jd(BcDTM* p0, BcDTM* p1, long p2, w* p3, void* p4);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int je(BcDTM* p0, long p1, DTMFeatureType* p2, int p3);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jf(BcDTM* p0, long p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jg(BcDTM* p0, BcDTM* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern e* jh(e* p0, Bentley.g* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void ji(e* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern ulong jj(e* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool jk(Bentley.an* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern IBcVLinearEl* jl(Bentley.an* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void jm(Bentley.an* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.an* jn(Bentley.an* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static extern bool jo(Bentley.ao* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern BcDTMDrapedLine* jp(Bentley.ao* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void jq(Bentley.ao* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.ao* jr(Bentley.ao* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int js(BcDTMComplexLinearFeature* p0, Bentley.f* p1, int p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jt(BcDTMComplexLinearFeature* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern IBcLinearEl* ju(Bentley.f* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jv(BcDTMFeature* p0, Bentley.f* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void jw(Bentley.f* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.f* jx(Bentley.f* p0, IBcLinearEl* p1, [MarshalAs(UnmanagedType.U1)] bool p2);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jy(BcDTMDrapedLine* p0, Bentley.an* p1, BcDTMDrapedLine.DTMDrapedLineFlag p2, double* p3, int p4);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int jz(BcDTM* p0, Bentley.ao* p1, IBcLinearElPointArray* p2, double p3);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int ka(BcDTM* p0, Bentley.ao* p1, IBcLinearEl* p2, double p3, double p4);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern Bentley.DPoint3d* kb(e* p0, ulong p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern DTMStatusInt kc(IDTM* p0, e* p1);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void* _getFiberPtrId();

    /// <summary>
    /// go calls this only while dl is set, so the native shutdown runs at most once per startup.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void _cexit();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void Sleep(uint p0);

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern void abort();

    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
    internal static extern void __security_init_cookie();

    /// <summary>
    /// Static entry point for a native feature-ID callback: userP must point to a
    /// DTMFeatureIDCallbackForwarder, and a null pointer raises ArgumentNullException through
    /// ThrowingPolicy.Apply before any cast. The int returned by ek goes straight back to the
    /// native caller.
    /// </summary>
    internal static int el(long prevId, long newId, int featureNum, DTMFeatureType featureType, long userTag, void* userP)
    {
        if (userP == null)
            throw ThrowingPolicy.Apply(new ArgumentNullException("userP"));

        return ek((DTMFeatureIDCallbackForwarder*)userP, prevId, newId, featureNum, featureType, userTag);
    }

    /// <summary>
    /// Same pattern for dynamic feature browsing: userP is checked, cast to a
    /// DTMBrowseDynamicFeatureCallbackForwarder, and also passed on unchanged as the last argument,
    /// so en receives both the typed and the raw pointer.
    /// </summary>
    internal static int eo(DTMFeatureType featureType, long userTag, long id, Bentley.DPoint3d* featurePtsP, ulong numFeaturePts, void* userP)
    {
        if (userP == null)
            throw ThrowingPolicy.Apply(new ArgumentNullException("userP"));

        return en((DTMBrowseDynamicFeatureCallbackForwarder*)userP, featureType, userTag, id, featurePtsP, numFeaturePts, userP);
    }

    /// <summary>
    /// Reinterprets the pointer type only; the address passed to hx is the same one received.
    /// </summary>
    internal static void eq(w* t)
    {
        hx((aa*)t);
    }

    /// <summary>
    /// As eq, but casting x* to af* for hz.
    /// </summary>
    internal static void es(x* t)
    {
        hz((af*)t);
    }

    /// <summary>
    /// Reads the delegate held by the handle in the first eight bytes of *t; the cast throws
    /// InvalidCastException if the target is another type, and an empty handle yields null. ew must
    /// already have filled the slot.
    /// </summary>
    [SecuritySafeCritical]
    internal static DTMDynamicDtmFeatureBrowseDelegate et(ab* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return (DTMDynamicDtmFeatureBrowseDelegate)handle.Target;
    }

    /// <summary>
    /// Replaces the handle's target in place and returns root, so the same handle value stays in
    /// the struct and only the referenced delegate changes.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static ab* eu(ab* root, DTMDynamicDtmFeatureBrowseDelegate t)
    {
        IntPtr pointer = new IntPtr(*(long*)root);
        GCHandle handle = (GCHandle)pointer;
        handle.Target = (object)t;
        return root;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot; after this the slot holds no handle, so et and eu must
    /// not be used on it until ew runs again.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ev(ab* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)t = 0L;
    }

    /// <summary>
    /// Allocates a handle with a null target and writes its value into the first eight bytes of *t,
    /// overwriting whatever was there; call it once before eu or et.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static ab* ew(ab* t)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)t = (long)pointer.ToPointer();
        return t;
    }

    /// <summary>
    /// Same slot layout as et, holding DTMFeatureIDCallbackArgs; ey below reads the same slot in
    /// the same way.
    /// </summary>
    [SecuritySafeCritical]
    internal static DTMFeatureIDCallbackArgs ex(ac* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return (DTMFeatureIDCallbackArgs)handle.Target;
    }

    [SecuritySafeCritical]
    internal static DTMFeatureIDCallbackArgs ey(ac* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return (DTMFeatureIDCallbackArgs)handle.Target;
    }

    /// <summary>
    /// Sets the DTMFeatureIDCallbackArgs target of an existing handle; fb must have run first.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static ac* ez(ac* root, DTMFeatureIDCallbackArgs t)
    {
        IntPtr pointer = new IntPtr(*(long*)root);
        GCHandle handle = (GCHandle)pointer;
        handle.Target = (object)t;
        return root;
    }

    /// <summary>
    /// Frees and zeroes the ac slot, pairing with fb.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void fa(ac* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)t = 0L;
    }

    /// <summary>
    /// Allocates an empty handle for an ac slot.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static ac* fb(ac* t)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)t = (long)pointer.ToPointer();
        return t;
    }

    /// <summary>
    /// ad slots hold a DTMFeatureIDCallbackDelegate with the same allocate, set, read, free order
    /// as the other slot types.
    /// </summary>
    [SecuritySafeCritical]
    internal static DTMFeatureIDCallbackDelegate fc(ad* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return (DTMFeatureIDCallbackDelegate)handle.Target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static ad* fd(ad* root, DTMFeatureIDCallbackDelegate t)
    {
        IntPtr pointer = new IntPtr(*(long*)root);
        GCHandle handle = (GCHandle)pointer;
        handle.Target = (object)t;
        return root;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void fe(ad* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)t = 0L;
    }

    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static ad* ff(ad* t)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)t = (long)pointer.ToPointer();
        return t;
    }

    /// <summary>
    /// ae slots hold any object, so fg returns the target without a cast and fh accepts any value,
    /// null included.
    /// </summary>
    [SecuritySafeCritical]
    internal static object fg(ae* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return handle.Target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static ae* fh(ae* root, object t)
    {
        IntPtr pointer = new IntPtr(*(long*)root);
        GCHandle handle = (GCHandle)pointer;
        handle.Target = t;
        return root;
    }

    /// <summary>
    /// Frees and zeroes the ae slot; fj must have allocated it first.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void fi(ae* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)t = 0L;
    }

    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static ae* fj(ae* t)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)t = (long)pointer.ToPointer();
        return t;
    }

    /// <summary>
    /// Destructor helper in the scalar-deleting style: il always runs, and the 8-byte block is
    /// released only when bit 0 of flags is set. For example, flags = 1 runs il then delete, and
    /// flags = 0 runs only il. The address t is returned in both cases.
    /// </summary>
    internal static void* fk(Bentley.h* t, uint flags)
    {
        il(t);
        if ((flags & 1u) != 0u)
        {
            delete(t, 8uL);
        }

        return t;
    }

    /// <summary>
    /// Returns the pointer unchanged; fm does the same for ah*.
    /// </summary>
    internal static ag* fl(ag* t)
    {
        return t;
    }

    internal static ah* fm(ah* t)
    {
        return t;
    }

    /// <summary>
    /// Always throws; used by gr when cleanup after a load failure itself fails, keeping both the
    /// first failure and the nested one. nestedException is null when the nested failure was not an
    /// Exception.
    /// </summary>
    internal static void fn(Exception innerException, Exception nestedException)
    {
        throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }

    /// <summary>
    /// Both overloads always throw ModuleLoadException; the second keeps the underlying failure as
    /// the inner exception.
    /// </summary>
    internal static void fo(string errorMessage)
    {
        throw new ModuleLoadException(errorMessage);
    }

    internal static void fo(string errorMessage, Exception innerException)
    {
        throw new ModuleLoadException(errorMessage, innerException);
    }

    /// <summary>
    /// Registers handler with ModuleUninitializer; gl uses this to subscribe gq.
    /// </summary>
    internal static void fp(EventHandler handler)
    {
        ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }

    /// <summary>
    /// Reads the native DllMain reason: values 0 and 1 yield false, and any other value, such as 2,
    /// yields true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code()
    {
        uint reason = __scrt_native_dllmain_reason;
        switch (reason)
        {
            case 0u:
            case 1u:
                return false;
        }

        return true;
    }

    /// <summary>
    /// Ignores cookie and returns 0; KeepAlive is given a boxed int.MaxValue.
    /// </summary>
    [SecuritySafeCritical]
    internal static int ft(void* cookie)
    {
        GC.KeepAlive((object)int.MaxValue);
        return 0;
    }

    /// <summary>
    /// &amp;&amp; binds tighter than ||, so the result is (fu() &amp;&amp; !di) || (fv() &amp;&amp;
    /// !dp &amp;&amp; native startup has not started). For example, fu() true with di false gives
    /// true whatever the second group is.
    /// </summary>
    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool fw()
    {
        int result;
        if (fu() && !di || fv() && !dp && __scrt_current_native_startup_state == __scrt_native_startup_state.__scrt_native_startup_not_started)
        {
            result = 1;
        }
        else
        {
            result = 0;
        }

        return (byte)result != 0;
    }

    /// <summary>
    /// Returns dg as is.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool fx()
    {
        return dg;
    }

    /// <summary>
    /// fz through gf each put one module field back to its starting value: 0, false or
    /// Progress.Never.
    /// </summary>
    internal static void fz()
    {
        dk = 0;
    }

    internal static void ga()
    {
        db = 0;
    }

    internal static void gb()
    {
        dm = false;
    }

    internal static void gc()
    {
        dn = Progress.Never;
    }

    internal static void gd()
    {
        dd = Progress.Never;
    }

    internal static void ge()
    {
        dq = Progress.Never;
    }

    internal static void gf()
    {
        df = Progress.Never;
    }

    /// <summary>
    /// Stores a more specific message in the ap slot first, so a failure inside fy is reported by
    /// gu (which reads the slot through gv) with this text.
    /// </summary>
    [SecuritySafeCritical]
    internal static void gh(LanguageSupport* t)
    {
        gw((ap*)t, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        fy();
    }

    /// <summary>
    /// Sets the registration-failure message, then subscribes gq to module unload so the unload
    /// path runs later.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void gl(LanguageSupport* t)
    {
        gw((ap*)t, "The C++ module failed to load during registration for the unload events.\n");
        fp(new EventHandler(gq));
    }

    /// <summary>
    /// Runs the app-level exit callback; gq and gr call it after adjusting dj.
    /// </summary>
    [SecurityCritical]
    internal static void gn()
    {
        _app_exit_callback();
    }

    /// <summary>
    /// Shutdown step: runs _exit_callback, clears di and dp, and only when dl is set runs _cexit
    /// and marks native startup as not started, so later startup checks such as fw see a fresh
    /// state. The cookie is ignored and 0 is always returned.
    /// </summary>
    [SecurityCritical]
    internal static int go(void* cookie)
    {
        _exit_callback();
        di = false;
        if (dl)
        {
            _cexit();
            __scrt_current_native_startup_state = __scrt_native_startup_state.__scrt_native_startup_not_started;
            dl = false;
        }

        dp = false;
        return 0;
    }

    /// <summary>
    /// Unload handler registered by gl. It acts only when dk is nonzero and this call is the one
    /// that changes db from 0 to 1, so repeated unload events do nothing.
    /// </summary>
    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    internal static void gq(object sender, EventArgs e)
    {
        if (dk != 0 && Interlocked.Exchange(ref db, 1) == 0)
        {
            // The decrement is read before gn runs, so gp follows gn only when this was the last
            // counted load: dj 1 becomes 0 and gp runs, while dj 2 becomes 1 and it does not.
            bool flag = Interlocked.Decrement(ref dj) == 0;
            gn();
            if (flag)
            {
                gp();
            }
        }
    }

    /// <summary>
    /// Undoes gu's load count after a failed load, with the same decrement, gn, gp order as gq. Any
    /// failure here is rethrown by fn with innerException as the original cause, so the first error
    /// is never lost.
    /// </summary>
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal static void gr(LanguageSupport* t, Exception innerException)
    {
        try
        {
            bool flag = Interlocked.Decrement(ref dj) == 0;
            gn();
            if (flag)
            {
                gp();
            }
        }
        catch (Exception nestedException)
        {
            fn(innerException, nestedException);
        }
        catch
        {
            fn(innerException, null);
        }
    }

    /// <summary>
    /// Prepares the ap slot: allocates the empty handle that gw and gv later use, and returns the
    /// same pointer.
    /// </summary>
    [SecurityCritical]
    internal static LanguageSupport* gs(LanguageSupport* t)
    {
        gy((ap*)t);
        return t;
    }

    /// <summary>
    /// Frees the ap slot; pairs with gs.
    /// </summary>
    [SecurityCritical]
    internal static void gt(LanguageSupport* t)
    {
        gx((ap*)t);
    }

    /// <summary>
    /// Main load step. It sets a generic failure message, counts the load in dj, then runs gm. On
    /// any failure, the count is undone only if it was taken, and the message currently in the slot
    /// is thrown as a ModuleLoadException.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void gu(LanguageSupport* t)
    {
        bool flag = false;
        // Constrained regions are prepared so the finally block below cannot be cut short after
        // starting; the increment and setting flag therefore happen together or not at all.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            gw((ap*)t, "The C++ module failed to load.\n");
            RuntimeHelpers.PrepareConstrainedRegions();
            try
            {
            }
            finally
            {
                // flag records that dj was incremented, so the catch blocks decrement it only in
                // that case and never below the number of counted loads.
                Interlocked.Increment(ref dj);
                flag = true;
            }

            gm(t);
        }
        catch (Exception exception)
        {
            if (flag)
            {
                gr(t, exception);
            }

            // gv reads whatever message was stored last, so a later gw call such as the one in gh
            // or gl replaces the generic text. fo always throws, so neither catch block returns
            // normally.
            fo(gv((ap*)t), exception);
        }
        catch
        {
            if (flag)
            {
                gr(t, null);
            }

            fo(gv((ap*)t), null);
        }
    }

    /// <summary>
    /// The ap slot holds a string: gv reads it, gw replaces it, gx frees the handle and zeroes the
    /// slot, and gy allocates an empty handle. gy must run before the others.
    /// </summary>
    [SecuritySafeCritical]
    internal static string gv(ap* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        return (string)handle.Target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static ap* gw(ap* root, string t)
    {
        IntPtr pointer = new IntPtr(*(long*)root);
        GCHandle handle = (GCHandle)pointer;
        handle.Target = (object)t;
        return root;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void gx(ap* t)
    {
        IntPtr pointer = new IntPtr(*(long*)t);
        GCHandle handle = (GCHandle)pointer;
        handle.Free();
        *(long*)t = 0L;
    }

    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static ap* gy(ap* t)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(long*)t = (long)pointer.ToPointer();
        return t;
    }

    /// <summary>
    /// Turns the raw value in ed back into a GCHandle, boxed as ValueType; null ed gives null
    /// rather than an empty handle.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static ValueType gz()
    {
        if (ed != null)
        {
            IntPtr intPtr = new IntPtr(ed);
            return (ValueType)GCHandle.FromIntPtr(intPtr);
        }

        return null;
    }

    /// <summary>
    /// Clears ed before calling hb, so gz returns null until ed is set again.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void ha(object value)
    {
        ed = null;
        hb(value);
    }

    /// <summary>
    /// True exactly when hc() returns a non-null value.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool he()
    {
        int result;
        if (hc() == null)
        {
            result = 0;
        }
        else
        {
            result = 1;
        }

        return (byte)result != 0;
    }

    /// <summary>
    /// Increments the nesting count, creating a new object through ha first when he() reports none,
    /// and starting the count from 0 in that case. For example, the first call creates the object
    /// and leaves ee at 1; a second call leaves ee at 2.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void hf()
    {
        if (!he())
        {
            ha(new object());
            ee = 0;
        }

        ee += 1;
    }

    /// <summary>
    /// Each call undoes one hf; when the count reaches 0, hd runs. Calls beyond the matching hf
    /// calls take ee below 0 without running hd again.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void hg()
    {
        ee += -1;
        if (ee == 0)
        {
            hd();
        }
    }

    /// <summary>
    /// Increments the count through hf and returns whether he() now reports an object.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool hh()
    {
        hf();
        return he();
    }

    /// <summary>
    /// Undoes one hh call.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void hi()
    {
        hg();
    }

    /// <summary>
    /// Only when hh succeeds: allocates 256 bytes as an exit list of 32 eight-byte entries, stores
    /// the encoded start in eb, sets ef equal to it to mark the list empty, and sets ec to 32.
    /// Returns 1 on that path and 0 otherwise.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static int _initatexit_m()
    {
        bool expected = true;
        int result = 0;
        bool flag = hh() == expected;
        if (flag)
        {
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            eb = (delegate *<void>*)EncodePointer(intPtr.ToPointer());
            ef = eb;
            ec = 32uL;
            result = 1;
        }

        return result;
    }

    /// <summary>
    /// Same setup for the app-domain list using the three static fields above, except that 1 is
    /// returned whether or not hh succeeded.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static int _initatexit_app_domain()
    {
        bool expected = true;
        bool flag = hh() == expected;
        if (flag)
        {
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            __onexitbegin_app_domain = (delegate *<void>*)EncodePointer((void*)intPtr);
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32uL;
        }

        return 1;
    }

    /// <summary>
    /// Module handle of the module that defines ThisModule, which hk uses to resolve tokens.
    /// </summary>
    [DebuggerStepThrough]
    internal static ModuleHandle hj()
    {
        return typeof(ThisModule).Module.ModuleHandle;
    }

    /// <summary>
    /// Treats the incoming pointer value as a metadata token, cast to int, resolves it to a method
    /// in this module, and returns that method's function pointer.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static delegate *<void*> hk(delegate *<void*> methodToken)
    {
        ModuleHandle moduleHandle = hj();
        RuntimeMethodHandle runtimeMethodHandle = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
        IntPtr intPtr = runtimeMethodHandle.GetFunctionPointer();
        return (delegate *<void*>)intPtr.ToPointer();
    }
}
