// The module class of this mixed-mode assembly: the native functions its managed code calls, declared without
// bodies (the native civil geometry engine is not in the tree). The names are kept as the code calls them.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley;
using Bentley.Cif.LinearGeometry;

/// <summary>
/// Each member is a static extern marked MethodImplOptions.Unmanaged with no DllImport, so the
/// runtime binds it to native code inside this same assembly rather than loading a separate
/// library. Every signature takes or returns raw pointers, so callers need an unsafe context, and
/// any pointer into managed memory must stay pinned with fixed for the whole call.
/// </summary>
internal class Module1
{
  /// <summary>
  /// PreserveSig hands the native return value back unchanged instead of treating it as an HRESULT
  /// to throw on. SuppressUnmanagedCodeSecurity skips the per-call security stack walk. Every
  /// declaration below carries the same pair, and one without them would not behave like the rest.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ReleaseMarshaller* GetMarshaller();

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe ReleaseMarshaller* mw();

  /// <summary>
  /// _removeRef takes a marshaller of the type GetMarshaller returns, together with an untyped void
  /// pointer. Nothing at compile time checks that the pointer is of the kind the marshaller
  /// expects.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void _removeRef(ReleaseMarshaller* marshaller, void* native);

  /// <summary>
  /// The size is a ulong, so a negative int cast to it becomes a very large value rather than
  /// raising an error.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void delete(void* native, ulong size);

  /// <summary>
  /// The BcCant pointer goes to native code unchecked, because the extern has no managed body that
  /// could test it for null or a freed object.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetCenterToCenter(BcCant* cant);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcCurvature* ni();

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcCurvature.Bend nf(BcCurvature* curvature);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double ng(BcCurvature* curvature);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double nh(BcCurvature* curvature);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearBSpline* mp(IBcLinearEl* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void aaa(IBcLinearElInters2d* intersections);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int aab(IBcLinearElInters2d* intersections);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void zz(IBcLinearElInters2d* intersections);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void pb(BcCurveSetInfo* curveSetInfo);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double pc(IBcLinearElClosed* element, double strokingTolerance, double tolerance);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe bool pe(IBcLinearElClosed* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* sf(IBcLinearEl* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearCircle* pg(IBcLinearEl* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearCircle* ph(IBcLinearEl* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double rc(IBcLinearCircle* arc);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearLine* ri(IBcLinearEl* element);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearComplex* rl(IBcLinearEl* element);

  /// <summary>
  /// PreserveSig leaves the int result unconverted, so any status it carries is left to the caller
  /// to check.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int bcLinearElCollection_addLinearEl(BCLINEARELCOLLECTION* collection, IBcLinearEl* element);

  /// <summary>
  /// The count comes back as a 32-bit int straight from the native side. It is read through the
  /// same collection pointer that bcLinearElCollection_addLinearEl adds elements to.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int bcLinearElCollection_getSize(BCLINEARELCOLLECTION* collection);
}
