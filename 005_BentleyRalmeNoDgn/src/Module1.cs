// The natives of this mixed-mode assembly that MstnViewport and PointDefinitionConverter call, declared without bodies
// (the host's native viewport and element functions are not in the tree). The names are kept as the code calls them.
using System.Runtime.CompilerServices;
using System.Security;

/// <summary>
/// Declared in the global namespace, so it is reachable without a using. Each member is a native
/// extern whose short name is used as it stands.
/// </summary>
internal static unsafe class Module1
{
    /// <summary>
    /// Takes no arguments and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void ano();

    /// <summary>
    /// Takes no arguments and returns an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* ann();

    /// <summary>
    /// Takes an untyped pointer and an int, and returns an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* anp(void* p0, int p1);

    /// <summary>
    /// Takes a viewport pointer and returns an untyped pointer, with the same signature as ary
    /// below.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* anm(Bentley.DgnPlatform.Viewport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* ary(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes an untyped pointer and returns a bool.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern bool akd(void* p0);

    /// <summary>
    /// Takes a viewport pointer and returns an int.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern int ayo(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Returns an IViewOutput pointer for the viewport given. arh and arg take that pointer type
    /// first.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern Bentley.DgnPlatform.IViewOutput* arv(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes an IViewOutput pointer, a Transform pointer and an int.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void arh(Bentley.DgnPlatform.IViewOutput* p0, Bentley.Transform* p1, int p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void arg(Bentley.DgnPlatform.IViewOutput* p0);

    /// <summary>
    /// Takes a viewport pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void axu(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// ayf and axr each take a viewport pointer and return a uint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern uint ayf(Bentley.DgnPlatform.Viewport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern uint axr(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes a viewport pointer and two uints, and returns a uint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern uint ayg(Bentley.DgnPlatform.Viewport* p0, uint p1, uint p2);

    /// <summary>
    /// Takes a viewport pointer and an int, and returns a uint.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern uint axq(Bentley.DgnPlatform.Viewport* p0, int p1);

    /// <summary>
    /// Takes a viewport pointer, two uints and two ints, and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void ayl(Bentley.DgnPlatform.Viewport* p0, uint p1, uint p2, int p3, int p4);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern uint ayh(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Returns an untyped pointer; axj below takes an untyped pointer and a double.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* axk(Bentley.DgnPlatform.Viewport* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void axj(void* p0, double p1);

    /// <summary>
    /// Takes a viewport pointer and returns an int.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern int axn(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Returns an ICachedDraw pointer, which is the type MstnCachedDraw's constructor and axh take.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern Bentley.DgnPlatform.ICachedDraw* axi(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes no arguments and returns an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* axf();

    /// <summary>
    /// Takes a viewport pointer and returns an untyped pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void* axg(Bentley.DgnPlatform.Viewport* p0);

    /// <summary>
    /// Takes an ICachedDraw pointer, a bool, two untyped pointers and an int.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void axh(Bentley.DgnPlatform.ICachedDraw* p0, bool p1, void* p2, void* p3, int p4);

    /// <summary>
    /// Takes a QvElem pointer and returns nothing.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern void axe(Bentley.DgnPlatform.QvElem* p0);

    /// <summary>
    /// Reads a point from the element handle and returns it by value, so the caller gets its own
    /// copy.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern Bentley.GeometryNET.DPoint3d GetPointUors(Bentley.DgnPlatform.ElementHandle* elem);

    /// <summary>
    /// Returns the element's model reference pointer, the type PointDefinitionConverter.Convert
    /// takes for both of its model arguments.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    internal static extern Bentley.DgnPlatform.DgnModelRef* GetModelRef(Bentley.DgnPlatform.ElementHandle* elem);
}
