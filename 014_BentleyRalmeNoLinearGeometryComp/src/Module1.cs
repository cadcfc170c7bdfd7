// The module class of this mixed-mode assembly: the native functions its managed code calls, declared without bodies
// (the civil engine's native constructors are not in the tree). The names are kept as the code calls them; the ones the
// other halves need have plain names.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

internal partial class Module1
{
  /// <summary>
  /// Selectors 0, 1 and 2, named for one value each, of the kind the int which argument of
  /// GetConstructionValue and SetConstructionValue takes; being const, each use compiles to the
  /// literal.
  /// </summary>
  internal const int ValueRadius = 0;
  internal const int ValueInsideCircleMaxRadius = 1;
  internal const int ValueInsideCircleMinRadius = 2;

  /// <summary>
  /// Every extern here binds with MethodImplOptions.Unmanaged and PreserveSig, so the call goes
  /// straight to native code and its return value comes back as is; SuppressUnmanagedCodeSecurity
  /// skips the per-call stack walk for unmanaged-code permission. A raw pointer and its size go in
  /// together as void* and ulong.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void delete(void* native, ulong size);

  /// <summary>
  /// The argument is untyped, so any pointer compiles here; the caller must pass a construction of
  /// the kind the creation functions below hand back as void*.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void ReleaseComplexOrBasicConstructionWrapper(void* construction);

  /// <summary>
  /// Turns a NativeHandle8C pointer into an untyped pointer, the form that the void* construction
  /// parameters of the setters and solution getters below accept.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* GetComplexConstructorPtr(NativeHandle8C* handle);

  /// <summary>
  /// Compares two linear elements within the given tolerance and answers with a bool.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe bool CheckForParallelElements(IBcLinearEl* first, IBcLinearEl* second, double tolerance);

  /// <summary>
  /// Back and ahead variants share one signature, a base constructor plus a transition link, so
  /// mixing them up still compiles.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcStrcBackTransition(BcBaseConstructor* constructor, IBcTransitionLink* link);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcStrcAheadTransition(BcBaseConstructor* constructor, IBcTransitionLink* link);

  /// <summary>
  /// This setter and its siblings take the constructor as void*, while BcStseSetEndDir and
  /// BcSetOffset take typed pointers and are checked by the compiler.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcSstsSetTg(void* constructor, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcSstsSetCurveLength(void* constructor, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcStseSetEndDir(ComplexConstructionFromElementToPoint* constructor, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcSstsSetSweep(void* constructor, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcSetOffset(IBcComplexConstruction* constructor, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void BcSstsSetForward(void* constructor, bool value);

  /// <summary>
  /// Both of these creators take a back and an ahead element and return an untyped construction
  /// pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateLCLConstruction(IBcLinearEl* backArc, IBcLinearEl* aheadArc);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateLTLCLTLConstruction(IBcLinearEl* backArc, IBcLinearEl* aheadArc);

  /// <summary>
  /// Unlike the other creators, this one returns a typed BcTLCLTFromAnyToAny pointer.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe BcTLCLTFromAnyToAny* CreateTLCLTConstruction(IBcLinearEl* back, IBcLinearEl* ahead, bool preserveGeometry);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateTLCLTLConstruction(IBcLinearEl* element1, IBcLinearEl* element2, bool preserveGeometry, bool reversed);

  /// <summary>
  /// Reads a double from a construction by the int which selector; SetConstructionValue below
  /// writes one back with the same selector.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetConstructionValue(void* construction, int which);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetConstructionValue(void* construction, int which, double value);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetComplexSolution(void* construction, int selection, bool mainCurveOnly);

  /// <summary>
  /// Takes the loop flag and an int sector of the same form that GetNearPointSector and
  /// GetPointSector return, so a sector found there can be passed here.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetFilletSolution(void* construction, bool loop, int sector, bool mainCurveOnly);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetFilletPointSolution(void* construction, bool loop, int sector, DPoint3d point, bool atStart);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GetNearPointSector(void* construction, bool loop, DPoint3d point);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcTransitionLink* CreateTransitionLink();

  /// <summary>
  /// Most of the arguments are plain doubles, so a swapped radius or direction still compiles; the
  /// order must follow this declaration.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetTransitionElement(IBcTransitionLink* back, IBcTransitionLink* ahead, double intermediateRadius, DPoint3d startPoint, double startRadius, double targetRadius, double direction, int hand);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetCurveToPointSolution(void* construction, int hand, bool reverseCurve, bool useThruPoint, DPoint3d thruPoint);

  /// <summary>
  /// The point is passed by value as a DPoint3d, so the native side works on its own copy.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateTLCLTToPointConstruction(IBcLinearEl* element, DPoint3d endPoint, bool preserveGeometry);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GetPointSector(void* construction, bool loop, DPoint3d point, int hand);
}
