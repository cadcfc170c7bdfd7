// The members of the complex constructions and transition links that the geometry model's rules call: their
// constructors from the elements they join, the values they are set up with, and their solutions (the S-curve's with
// both elements adjusted alike). The construction work is native (the civil engine's constructors), reached through
// this assembly's Module1, declared without bodies as the other natives are.
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public sealed partial class TransitionLink
    {
        /// <summary>A link of the kind; its native link is made now when asked, else on first use.</summary>
        public TransitionLink(TransitionLinkType type, bool createNative) : this()
        {
            // The kind is stored on the managed side in every case. SetType runs only when
            // createNative is true. With false, GetBcTransitionLink creates the native link later,
            // the first time something asks for it.
            m_type = type;
            if (createNative)
                SetType(type);
        }

        /// <summary>A link of the kind with its value and radius.</summary>
        public TransitionLink(TransitionLinkType type, double value, double radius) : this(type, true)
        {
            // The chained constructor passes true, so the native link already exists and its kind
            // has been set before Value and Radius are assigned.
            Value = value;
            Radius = radius;
        }

        /// <summary>Length of the transition from radius 0 to the target radius.</summary>
        public double GetSpiralLength(double targetRadius)
        {
            // A spiral from a tangent starts at radius 0. For example, GetSpiralLength(500.0)
            // gives the same result as GetSpiralLength(0.0, 500.0).
            return GetSpiralLength(0.0, targetRadius);
        }

        /// <summary>Length of the transition between the start and target radius.</summary>
        public unsafe double GetSpiralLength(double startRadius, double targetRadius)
        {
            // GetBcTransitionLink creates the native link and its release marshaller if neither
            // exists yet. A link built with createNative false can therefore allocate them here.
            double ret = Module1.GetTransitionLinkSpiralLength(GetBcTransitionLink(), startRadius, targetRadius);
            // Keeps this wrapper reachable until the native call returns. Without it, the
            // finalizer could run Dispose(false) and release the link while its pointer is still
            // in use.
            GC.KeepAlive(this);
            return ret;
        }
    }

    public partial class TLCLToElementConstructor
    {
        /// <summary>A curve from the element to the end point, built by the construction method.</summary>
        public unsafe TLCLToElementConstructor(LinearElement element, DPoint3d endPoint, ArcConstructionType constructType)
        {
            // m_ptr is a native handle, not the constructor itself. Every member below reaches the
            // constructor through GetComplexConstructorPtr(m_ptr). The managed ArcConstructionType
            // is mapped by ToBcCurveConstructionMethod before it is cast to int.
            m_ptr = Module1.CreateTLCLToElementConstruction(element.GetNativeElement(), endPoint, (int)ToBcCurveConstructionMethod(constructType));
            // GetNativeElement hands over a raw pointer. This keeps the element from being
            // finalized before the native constructor has finished using it.
            GC.KeepAlive(element);
        }

        /// <summary>
        /// This property has a setter only, like the other settings here. Values go straight into
        /// the native constructor and are not kept on the managed side, so nothing can read them
        /// back.
        /// </summary>
        public unsafe ArcConstructionType ConstructType
        {
            set { Module1.SetConstructionMethod(Module1.GetComplexConstructorPtr(m_ptr), (int)ToBcCurveConstructionMethod(value)); GC.KeepAlive(this); }
        }

        /// <summary>
        /// The radius is written under the ValueRadius key of the shared keyed-value setter.
        /// </summary>
        public unsafe double ArcRadius
        {
            set { Module1.SetConstructionValue(Module1.GetComplexConstructorPtr(m_ptr), Module1.ValueRadius, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// The three point properties share one native setter. The selector picks the slot:
        /// PointStart (0), PointEnd (1) or PointThrough (2).
        /// </summary>
        public unsafe DPoint3d StartPoint
        {
            set { Module1.SetConstructionPoint(Module1.GetComplexConstructorPtr(m_ptr), Module1.PointStart, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Uses selector PointEnd (1).
        /// </summary>
        public unsafe DPoint3d EndPoint
        {
            set { Module1.SetConstructionPoint(Module1.GetComplexConstructorPtr(m_ptr), Module1.PointEnd, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Uses selector PointThrough (2).
        /// </summary>
        public unsafe DPoint3d ThruPoint
        {
            set { Module1.SetConstructionPoint(Module1.GetComplexConstructorPtr(m_ptr), Module1.PointThrough, value); GC.KeepAlive(this); }
        }

        /// <summary>The whole curve (tangent, arc, tangent) on the hand.</summary>
        public unsafe LinearElement GetSolution(Hand hand, bool reverseCurve, bool isMajor)
        {
            // The last argument, false, asks for the full tangent, arc and tangent.
            // GetMainCurveSolution passes true to get the arc alone.
            var element = Module1.GetCurveToElementSolution(Module1.GetComplexConstructorPtr(m_ptr), (int)hand, reverseCurve, isMajor, false);
            GC.KeepAlive(this);
            // When no curve fits, the result can be null, which LTLFromCurveToCurveConstructor
            // checks for. Callers should test for it.
            return NativeResults.Element(element);
        }

        /// <summary>The whole curve on the hand, neither reversed nor major.</summary>
        public LinearElement GetSolution(Hand hand)
        {
            // Uses the plain case: reverseCurve and isMajor both false.
            return GetSolution(hand, false, false);
        }

        /// <summary>The arc of the curve only.</summary>
        public unsafe LinearElement GetMainCurveSolution(Hand hand, bool reverseCurve, bool isMajor)
        {
            // Same native call as GetSolution, but mainCurveOnly is true, so only the arc comes
            // back.
            var element = Module1.GetCurveToElementSolution(Module1.GetComplexConstructorPtr(m_ptr), (int)hand, reverseCurve, isMajor, true);
            GC.KeepAlive(this);
            return NativeResults.Element(element);
        }
    }

    public partial class LTLFromCurveToCurveConstructor
    {
        /// <summary>A line with transitions joining the two arcs.</summary>
        public unsafe LTLFromCurveToCurveConstructor(CircularArc element1P, CircularArc element2P)
        {
            // The void* from the native create call is wrapped in an IntPtr. FinalizeNative
            // releases it later and sets it back to zero.
            m_nativePtr = new IntPtr(Module1.CreateLTLConstruction(element1P.GetNativeElement(), element2P.GetNativeElement()));
            GC.KeepAlive(element1P);
            GC.KeepAlive(element2P);
        }

        /// <summary>
        /// Key ValueSpiralRatio (3). LCLFromCurveToCurveConstructor.TransitionRatio writes the same
        /// key.
        /// </summary>
        public unsafe double SpiralRatio
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueSpiralRatio, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Key ValueIntermediateLength (4). This is the same key that LCL's CurveLength uses, here
        /// standing for the straight between the transitions.
        /// </summary>
        public unsafe double TangentLength
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueIntermediateLength, value); GC.KeepAlive(this); }
        }

        /// <summary>The solution chosen, with the transition links and floating element set now.</summary>
        public unsafe LinearElement GetSolution(SolutionSelection solSelection)
        {
            // Clears any status left from an earlier call first. Otherwise a previous
            // NoSolutionFound would still show after a later call succeeds.
            ResetError();
            // Pushes the managed-side settings into the native constructor just before solving, so
            // the solution uses their current values.
            InitNativeElement((BcTangentConstructor*)m_nativePtr.ToPointer());
            // The floating-element choice is held in m_floatingElement and is only sent to native
            // here. Assigning it has no native effect until GetSolution runs.
            Module1.SetFloatingElement(m_nativePtr.ToPointer(), (int)m_floatingElement);
            // false asks for the whole construction rather than only the main curve.
            LinearElement solution = NativeResults.Element(Module1.GetComplexSolution(m_nativePtr.ToPointer(), (int)solSelection, false));
            // A null result is turned into ErrorStatus.NoSolutionFound, and null is still
            // returned.
            if (solution == null)
                SetError(ErrorStatus.NoSolutionFound);
            return solution;
        }
    }

    public partial class LCLFromCurveToCurveConstructor
    {
        /// <summary>
        /// This is stored natively. GetThroughPointSolution takes its own loop argument on every
        /// call.
        /// </summary>
        public unsafe bool LoopSolution
        {
            set { Module1.SetLoopSolution(m_nativePtr.ToPointer(), value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// The managed FloatingElement value is passed as its int value, unconverted.
        /// </summary>
        public unsafe FloatingElement FloatingElem
        {
            set { Module1.SetFloatingElement(m_nativePtr.ToPointer(), (int)value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Key ValueSpiralRatio (3), shared with LTL's SpiralRatio.
        /// </summary>
        public unsafe double TransitionRatio
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueSpiralRatio, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Key ValueIntermediateLength (4).
        /// </summary>
        public unsafe double CurveLength
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueIntermediateLength, value); GC.KeepAlive(this); }
        }

        /// <summary>The solution through the point; zero radii bound nothing.</summary>
        public unsafe LinearElement GetThroughPointSolution(bool loop, SolutionSelection solSelection, DPoint3d thruPoint, double maxStartingRadius, double minStartingRadius)
        {
            // The loop and selection passed here apply to this call. The result may be null.
            return NativeResults.Element(Module1.GetComplexThroughPointSolution(m_nativePtr.ToPointer(), loop, (int)solSelection, thruPoint, maxStartingRadius, minStartingRadius));
        }
    }

    public partial class LTLCLTLFromCurveToCurveConstructor
    {
        /// <summary>
        /// Key ValueBackIntermediateLength (5), for the straight between the back transition and
        /// the arc.
        /// </summary>
        public unsafe double BackIntermediateTangentLength
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueBackIntermediateLength, value); GC.KeepAlive(this); }
        }

        /// <summary>
        /// Key ValueAheadIntermediateLength (6), for the straight on the ahead side.
        /// </summary>
        public unsafe double AheadIntermediateTangentLength
        {
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueAheadIntermediateLength, value); GC.KeepAlive(this); }
        }

        /// <summary>The solution through the point; zero radii bound nothing.</summary>
        public unsafe LinearElement GetThroughPointSolution(bool loop, SolutionSelection solSelection, DPoint3d thruPoint, double maxStartingRadius, double minStartingRadius)
        {
            // Uses the same native through-point call as the LCL constructor. The loop and
            // selection arguments apply to this call only.
            return NativeResults.Element(Module1.GetComplexThroughPointSolution(m_nativePtr.ToPointer(), loop, (int)solSelection, thruPoint, maxStartingRadius, minStartingRadius));
        }
    }

    public partial class LTToElementConstructor
    {
        /// <summary>A line (with its back transition) from the element to the end point.</summary>
        public unsafe LTToElementConstructor(LinearElement element, DPoint3d endPoint)
        {
            // Same ownership pattern as the other constructors: the native pointer is owned here
            // and released by FinalizeNative.
            m_nativePtr = new IntPtr(Module1.CreateLTToElementConstruction(element.GetNativeElement(), endPoint));
            GC.KeepAlive(element);
        }

        public unsafe double OffsetToElement
        {
            // The offset is not a keyed value. It goes through BcSetOffset, with the pointer cast
            // to the complex-construction interface.
            set { Module1.BcSetOffset((IBcComplexConstruction*)m_nativePtr.ToPointer(), value); GC.KeepAlive(this); }
        }

        public unsafe double SkewAngle
        {
            // Key ValueSkewAngle (7).
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueSkewAngle, value); GC.KeepAlive(this); }
        }

        public unsafe TangentConstructionType ConstructType
        {
            // The enum is cast straight to int. This differs from TLCLToElementConstructor, which
            // maps its type through ToBcCurveConstructionMethod first.
            set { Module1.SetConstructionMethod(m_nativePtr.ToPointer(), (int)value); GC.KeepAlive(this); }
        }

        /// <summary>The solution on the side, with the back transition set now.</summary>
        public unsafe LinearElement GetSolution(LeftRightSelection selection)
        {
            // The back transition is pushed only at solve time and only when one is set. When it
            // is null, no back transition is passed.
            if (m_backTransitionLink != null)
                Module1.BcStrcBackTransition((BcBaseConstructor*)m_nativePtr.ToPointer(), m_backTransitionLink.GetNative());
            // The left/right selection is passed as its int value. Callers must check the result
            // for null.
            var element = Module1.GetSideSolution(m_nativePtr.ToPointer(), (int)selection);
            GC.KeepAlive(this);
            return NativeResults.Element(element);
        }
    }

    public partial class SCSTSCSFromAnyToAnyConstructor
    {
        /// <summary>The solution with both elements adjusted alike (as the profile reverse curves ask for it).</summary>
        public LinearElement GetSolution(bool sameSide, bool adjustElements)
        {
            // Passes the one adjustElements flag for both elements. For example, GetSolution(true,
            // false) calls GetSolution(true, false, false).
            return GetSolution(sameSide, adjustElements, adjustElements);
        }
    }

    public partial class SFromElementToElementConstructor
    {
        /// <summary>A spiral of the kind joining the two elements.</summary>
        public unsafe SFromElementToElementConstructor(LinearElement element1P, LinearElement element2P, SpiralType spiralType)
        {
            // The spiral type is passed as its int value. Both elements are kept alive until the
            // native construction has been created.
            m_nativePtr = new IntPtr(Module1.CreateSpiralToElementConstruction(element1P.GetNativeElement(), element2P.GetNativeElement(), (int)spiralType));
            GC.KeepAlive(element1P);
            GC.KeepAlive(element2P);
        }

        public unsafe DPoint3d NearPoint
        {
            // The near point is computed and held natively, and this getter reads it back. The
            // class has no setter for it.
            get { DPoint3d point = Module1.GetConstructionNearPoint(m_nativePtr.ToPointer()); GC.KeepAlive(this); return point; }
        }

        public unsafe ErrorStatus GetEvaluationError()
        {
            // The native int status is cast directly to ErrorStatus, so the two enumerations must
            // keep matching values.
            var status = (ErrorStatus)Module1.GetConstructionError(m_nativePtr.ToPointer());
            GC.KeepAlive(this);
            return status;
        }

        /// <summary>The spiral on the side.</summary>
        public unsafe LinearElement GetSolution(TransitionSide side)
        {
            // Unlike LTLFromCurveToCurveConstructor, this does not record an error on failure.
            // Callers read GetEvaluationError instead.
            var element = Module1.GetSideSolution(m_nativePtr.ToPointer(), (int)side);
            GC.KeepAlive(this);
            return NativeResults.Element(element);
        }
    }
}

internal partial class Module1
{
  /// <summary>
  /// Keys for the keyed-value setter. Each names the one setting it writes, so reusing a key
  /// overwrites that setting.
  /// </summary>
  internal const int ValueSpiralRatio = 3;
  internal const int ValueIntermediateLength = 4;
  internal const int ValueBackIntermediateLength = 5;
  internal const int ValueAheadIntermediateLength = 6;
  internal const int ValueSkewAngle = 7;
  /// <summary>
  /// Slot selectors for SetConstructionPoint, numbered separately from the value keys.
  /// </summary>
  internal const int PointStart = 0;
  internal const int PointEnd = 1;
  internal const int PointThrough = 2;

  /// <summary>
  /// The externs have native bodies. PreserveSig returns results as declared, and
  /// SuppressUnmanagedCodeSecurity skips the unmanaged-code permission stack walk. This create call
  /// returns a handle, unlike the void* constructors below.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe NativeHandle8C* CreateTLCLToElementConstruction(IBcLinearEl* element, DPoint3d endPoint, int method);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateLTLConstruction(IBcLinearEl* backArc, IBcLinearEl* aheadArc);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateLTToElementConstruction(IBcLinearEl* element, DPoint3d endPoint);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void* CreateSpiralToElementConstruction(IBcLinearEl* element1, IBcLinearEl* element2, int spiralType);

  /// <summary>
  /// which takes PointStart, PointEnd or PointThrough.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetConstructionPoint(void* construction, int which, DPoint3d point);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetConstructionMethod(void* construction, int method);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetFloatingElement(void* construction, int floatingElement);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe void SetLoopSolution(void* construction, bool loop);

  /// <summary>
  /// mainCurveOnly true returns only the arc.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetCurveToElementSolution(void* construction, int hand, bool reverseCurve, bool isMajor, bool mainCurveOnly);

  /// <summary>
  /// The construction pointer must be live for the whole call.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetComplexThroughPointSolution(void* construction, bool loop, int selection, DPoint3d thruPoint, double maxStartingRadius, double minStartingRadius);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe IBcLinearEl* GetSideSolution(void* construction, int side);

  /// <summary>
  /// Returns an int that callers cast to ErrorStatus.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe int GetConstructionError(void* construction);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe DPoint3d GetConstructionNearPoint(void* construction);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetTransitionLinkValue(IBcTransitionLink* link);

  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetTransitionLinkRadius(IBcTransitionLink* link);

  /// <summary>
  /// Both radii are passed as given. GetSpiralLength(target) supplies 0.0 as the start radius.
  /// </summary>
  [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
  internal static extern unsafe double GetTransitionLinkSpiralLength(IBcTransitionLink* link, double startRadius, double targetRadius);
}
