// The other halves of the complex constructions and transition links: the members their interfaces and bases require
// and the initialisation and release their given halves call. The construction work is native (the civil engine's
// constructors), reached through this assembly's Module1.
using System;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Every native solution in these constructions is turned into a managed element through this
    /// one helper.
    /// </summary>
    internal static class NativeResults
    {
        /// <summary>
        /// Casts the untyped pointer to a linear element and lets CreateManagedGeometry build the
        /// managed type. Callers that use "as CircularArc" get null when the result is missing or
        /// is not an arc.
        /// </summary>
        internal static unsafe LinearElement Element(void* element)
        {
            return LinearElement.CreateManagedGeometry((IBcLinearEl*)element);
        }
    }

    public partial class LCLFromCurveToCurveConstructor
    {
        /// <summary>A curve joining the two arcs with a line between them.</summary>
        public unsafe LCLFromCurveToCurveConstructor(CircularArc element1P, CircularArc element2P)
        {
            // The arcs are kept alive until the native construction has been created from their
            // pointers.
            m_nativePtr = new IntPtr(Module1.CreateLCLConstruction(element1P.GetNativeElement(), element2P.GetNativeElement()));
            GC.KeepAlive(element1P);
            GC.KeepAlive(element2P);
        }

        /// <summary>
        /// Runs only if the object was not disposed. Dispose(false) is the finalizer path of the
        /// dispose pattern.
        /// </summary>
        ~LCLFromCurveToCurveConstructor()
        {
            Dispose(false);
        }

        /// <summary>
        /// The radius is read and written through the ValueRadius key on the native constructor.
        /// Nothing is cached on the managed side.
        /// </summary>
        public virtual unsafe double Radius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius); }
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius, value); }
        }

        /// <summary>
        /// A read-only bound that the native constructor computes from the two arcs.
        /// </summary>
        public virtual unsafe double InsideCircleMaxRadius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueInsideCircleMaxRadius); }
        }

        public virtual unsafe double InsideCircleMinRadius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueInsideCircleMinRadius); }
        }

        /// <summary>
        /// This is a plain managed flag. Nothing in this class forwards it to the native
        /// constructor.
        /// </summary>
        public virtual bool BackIsReverseCurve { get; set; }

        public virtual bool AheadIsReverseCurve { get; set; }

        /// <summary>
        /// false asks for the whole construction.
        /// </summary>
        public virtual unsafe LinearElement GetSolution(SolutionSelection solSelection)
        {
            return NativeResults.Element(Module1.GetComplexSolution(m_nativePtr.ToPointer(), (int)solSelection, false));
        }

        /// <summary>
        /// true asks for the arc only. The "as" cast gives null when there is no arc.
        /// </summary>
        public virtual unsafe CircularArc GetSolutionMainCurveGeometry(SolutionSelection solSelection)
        {
            return NativeResults.Element(Module1.GetComplexSolution(m_nativePtr.ToPointer(), (int)solSelection, true)) as CircularArc;
        }

        /// <summary>
        /// This can safely run more than once. It zeroes the pointer after release, so a second
        /// call sees IntPtr.Zero and does nothing.
        /// </summary>
        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class LTLCLTLFromCurveToCurveConstructor
    {
        ~LTLCLTLFromCurveToCurveConstructor()
        {
            Dispose(false);
        }

        /// <summary>
        /// Creates the native construction from the two arcs. The same zero-check release in
        /// FinalizeNative frees it.
        /// </summary>
        private unsafe void Initialize(CircularArc element1P, CircularArc element2P)
        {
            m_nativePtr = new IntPtr(Module1.CreateLTLCLTLConstruction(element1P.GetNativeElement(), element2P.GetNativeElement()));
            GC.KeepAlive(element1P);
            GC.KeepAlive(element2P);
        }

        /// <summary>
        /// Backed by the native ValueRadius key, as in the LCL constructor.
        /// </summary>
        public virtual unsafe double Radius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius); }
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius, value); }
        }

        public virtual unsafe double InsideCircleMaxRadius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueInsideCircleMaxRadius); }
        }

        public virtual unsafe double InsideCircleMinRadius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueInsideCircleMinRadius); }
        }

        public virtual unsafe LinearElement GetSolution(SolutionSelection solSelection)
        {
            return NativeResults.Element(Module1.GetComplexSolution(m_nativePtr.ToPointer(), (int)solSelection, false));
        }

        public virtual unsafe CircularArc GetSolutionMainCurveGeometry(SolutionSelection solSelection)
        {
            // Returns the arc only, or null when the result is missing or is not an arc.
            return NativeResults.Element(Module1.GetComplexSolution(m_nativePtr.ToPointer(), (int)solSelection, true)) as CircularArc;
        }

        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class TLCLTFromAnyToAnyConstructor
    {
        /// <summary>
        /// This status is held on the managed side and is not queried from native.
        /// </summary>
        private ErrorStatus m_errorStatus;

        public virtual ErrorStatus GetEvaluationError()
        {
            return m_errorStatus;
        }

        /// <summary>
        /// Stores the native construction through the NativeElement property, not by writing
        /// m_nativePtr directly. preserveGeometry is fixed at this point.
        /// </summary>
        private unsafe void Initialize(LinearElement backElementP, LinearElement aheadElementP, bool preserveGeometry)
        {
            NativeElement = Module1.CreateTLCLTConstruction(backElementP.GetNativeElement(), aheadElementP.GetNativeElement(), preserveGeometry);
            GC.KeepAlive(backElementP);
            GC.KeepAlive(aheadElementP);
        }

        /// <summary>
        /// Releases once and zeroes the pointer, so repeated disposal is harmless.
        /// </summary>
        private unsafe void DisposeNativeElement()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }

        public virtual unsafe double Radius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius); }
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius, value); }
        }

        /// <summary>
        /// This is a separate managed flag. Changing it does not alter the preserveGeometry already
        /// given to the native construction.
        /// </summary>
        public virtual bool PreserveGeometry { get; set; }

        public virtual DPoint3d NearPoint { get; set; }

        public virtual unsafe LinearElement GetSolution(bool loop, TransitionSector sector)
        {
            // false returns the full construction. GetSolutionMainCurveGeometry passes true.
            return NativeResults.Element(Module1.GetFilletSolution(m_nativePtr.ToPointer(), loop, (int)sector, false));
        }

        public virtual unsafe CircularArc GetSolutionMainCurveGeometry(bool loop, TransitionSector sector)
        {
            return NativeResults.Element(Module1.GetFilletSolution(m_nativePtr.ToPointer(), loop, (int)sector, true)) as CircularArc;
        }

        public virtual unsafe LinearElement GetThroughPointSolution(bool loop, TransitionSector sector, DPoint3d thruPoint)
        {
            // The final flag false means the point is a through point. GetStartPointSolution
            // passes true to make the same point the start point.
            return NativeResults.Element(Module1.GetFilletPointSolution(m_nativePtr.ToPointer(), loop, (int)sector, thruPoint, false));
        }

        public virtual LinearElement GetThroughPointSolution(bool loop, DPoint3d thruPoint)
        {
            // Chooses the sector nearest the through point, then solves in that sector.
            return GetThroughPointSolution(loop, GetNearPointSector(loop, thruPoint), thruPoint);
        }

        public virtual unsafe LinearElement GetStartPointSolution(bool loop, TransitionSector sector, DPoint3d startPoint)
        {
            return NativeResults.Element(Module1.GetFilletPointSolution(m_nativePtr.ToPointer(), loop, (int)sector, startPoint, true));
        }

        public virtual unsafe TransitionSector GetNearPointSector(bool loop, DPoint3d point)
        {
            // The native sector number is cast directly to TransitionSector.
            return (TransitionSector)Module1.GetNearPointSector(m_nativePtr.ToPointer(), loop, point);
        }
    }

    public partial class TLCLTLFromAnyToCurveConstructor
    {
        ~TLCLTLFromAnyToCurveConstructor()
        {
            Dispose(false);
        }

        private unsafe void Initialize(LinearElement element1P, LinearElement element2P, bool preserveGeometry, bool reversed)
        {
            // reversed and preserveGeometry are fixed when the native construction is created.
            m_nativePtr = new IntPtr(Module1.CreateTLCLTLConstruction(element1P.GetNativeElement(), element2P.GetNativeElement(), preserveGeometry, reversed));
            GC.KeepAlive(element1P);
            GC.KeepAlive(element2P);
        }

        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }

        public virtual unsafe double Radius
        {
            get { return Module1.GetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius); }
            set { Module1.SetConstructionValue(m_nativePtr.ToPointer(), Module1.ValueRadius, value); }
        }

        public virtual DPoint3d NearPoint { get; set; }

        public virtual unsafe LinearElement GetSolution(bool loop, TransitionSector sector)
        {
            // Same fillet call as TLCLTFromAnyToAnyConstructor. The loop and sector pick the
            // solution.
            return NativeResults.Element(Module1.GetFilletSolution(m_nativePtr.ToPointer(), loop, (int)sector, false));
        }

        public virtual unsafe CircularArc GetSolutionMainCurveGeometry(bool loop, TransitionSector sector)
        {
            return NativeResults.Element(Module1.GetFilletSolution(m_nativePtr.ToPointer(), loop, (int)sector, true)) as CircularArc;
        }

        public virtual unsafe LinearElement GetThroughPointSolution(bool loop, TransitionSector sector, DPoint3d thruPoint)
        {
            return NativeResults.Element(Module1.GetFilletPointSolution(m_nativePtr.ToPointer(), loop, (int)sector, thruPoint, false));
        }

        public virtual LinearElement GetThroughPointSolution(bool loop, DPoint3d thruPoint)
        {
            // The sector is found from the point itself, as in the any-to-any fillet.
            return GetThroughPointSolution(loop, GetNearPointSector(loop, thruPoint), thruPoint);
        }

        public virtual unsafe TransitionSector GetNearPointSector(bool loop, DPoint3d point)
        {
            return (TransitionSector)Module1.GetNearPointSector(m_nativePtr.ToPointer(), loop, point);
        }
    }

    public sealed partial class TransitionLink
    {
        /// <summary>A transition link with a native link of its own (its kind and values are set afterwards).</summary>
        public TransitionLink()
        {
        }

        ~TransitionLink()
        {
            Dispose(false);
        }

        /// <summary>The native link, made on first use.</summary>
        private unsafe IBcTransitionLink* GetBcTransitionLink()
        {
            // The link is created on first request. Later calls return the same pointer, so each
            // wrapper owns at most one native link until it is released.
            if (m_nativeElm == null)
            {
                // The release marshaller is created together with the link, and only when the link
                // is.
                m_marshaller = ReleaseMarshaller.Create();
                m_nativeElm = Module1.CreateTransitionLink();
            }
            return m_nativeElm;
        }

        internal override unsafe IBcTransitionLink* GetNative()
        {
            // Used by ComplexTransitionLink and by LTToElementConstructor's back transition, so
            // asking for it can create the link.
            return GetBcTransitionLink();
        }

        private void DisposeNativeElement()
        {
            release_m_nativeElm();
        }

        public override unsafe LinearElement GetTransitionElement(DPoint3d startPoint, double startRadius, double targetRadius, double direction, Hand hand)
        {
            // A null ahead link and an intermediate radius of 0.0 make a single transition.
            // ComplexTransitionLink passes both links and its IntermediateElementRadius instead.
            var element = Module1.GetTransitionElement(GetBcTransitionLink(), null, 0.0, startPoint, startRadius, targetRadius, direction, (int)hand);
            GC.KeepAlive(this);
            return NativeResults.Element(element);
        }
    }

    public sealed partial class ComplexTransitionLink
    {
        /// <summary>A link of two transitions (back, then ahead) with an intermediate element between them.</summary>
        public ComplexTransitionLink(TransitionLink backTransition, TransitionLink aheadTransition)
        {
            // Only references are stored here. Each link's native pointer is fetched when
            // GetTransitionElement runs, which may create it then.
            m_backTransition = backTransition;
            m_aheadTransition = aheadTransition;
        }

        ~ComplexTransitionLink()
        {
            Dispose(false);
        }

        private void DisposeNativeElement()
        {
            release_m_nativeElm();
        }

        public override unsafe LinearElement GetTransitionElement(DPoint3d startPoint, double startRadius, double targetRadius, double direction, Hand hand)
        {
            // Keeping this object alive also keeps both links reachable through its fields during
            // the native call.
            var element = Module1.GetTransitionElement(m_backTransition.GetNative(), m_aheadTransition.GetNative(),
                IntermediateElementRadius, startPoint, startRadius, targetRadius, direction, (int)hand);
            GC.KeepAlive(this);
            return NativeResults.Element(element);
        }
    }

    public partial class LTLFromCurveToCurveConstructor
    {
        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class LTToElementConstructor
    {
        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class SFromElementToElementConstructor
    {
        private unsafe void FinalizeNative()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class SFromElementToPoint
    {
        private unsafe void FinalizeCalculatorData()
        {
            // Releases once and zeroes the pointer, so repeated calls do nothing.
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }
    }

    public partial class CFromElementToPoint
    {
        private unsafe void FinalizeCalculatorData()
        {
            if (m_nativePtr != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_nativePtr.ToPointer());
            m_nativePtr = IntPtr.Zero;
        }

        /// <summary>The curve on the given hand (reversed when asked), optionally through the set through point.</summary>
        public unsafe LinearElement GetSolution(Hand hand, bool reverseCurve, bool useThruPoint)
        {
            // m_thruPoint is passed on every call, and useThruPoint tells the native side whether
            // to use it.
            return NativeResults.Element(Module1.GetCurveToPointSolution(m_nativePtr.ToPointer(), (int)hand, reverseCurve, useThruPoint, m_thruPoint));
        }
    }

    public partial class TLCLTFromAnyToPointConstructor
    {
        private unsafe void Initialize(LinearElement element1P, DPoint3d endPoint, bool preserveGeometry)
        {
            // This class keeps its construction in m_cstrc rather than m_nativePtr.
            // ReleaseConstruction frees it.
            m_cstrc = new IntPtr(Module1.CreateTLCLTToPointConstruction(element1P.GetNativeElement(), endPoint, preserveGeometry));
            GC.KeepAlive(element1P);
        }

        private unsafe void ReleaseConstruction()
        {
            if (m_cstrc != IntPtr.Zero)
                Module1.ReleaseComplexOrBasicConstructionWrapper(m_cstrc.ToPointer());
            m_cstrc = IntPtr.Zero;
        }

        private unsafe TransitionSector GetSector(bool loop, DPoint3d point, Hand hand)
        {
            // Unlike GetNearPointSector in the other fillets, the hand is also passed.
            return (TransitionSector)Module1.GetPointSector(m_cstrc.ToPointer(), loop, point, (int)hand);
        }

        public unsafe LinearElement GetThroughPointSolution(bool loop, TransitionSector sector, DPoint3d thruPoint)
        {
            // false marks the point as a through point, as in the other fillet constructions.
            return NativeResults.Element(Module1.GetFilletPointSolution(m_cstrc.ToPointer(), loop, (int)sector, thruPoint, false));
        }
    }

    public partial class SCSTSCSFromAnyToAnyConstructor
    {
        /// <summary>
        /// The solution as one complex: the first element up to x (when it is adjusted), the entrance spiral, first
        /// arc and exit spiral, the connecting tangent, the second entrance spiral, arc and exit spiral, and the second
        /// element from y (when it is adjusted); the pieces that were not built are left out.
        /// </summary>
        private LinearElement ConstructSolution(LinearPoint x, LinearPoint y, bool adjustElement1, bool adjustElement2,
            CircularArc firstArc, CircularArc secondArc, Line tangent)
        {
            // Pieces are added in travel order, and CreateByComponents joins them in that order.
            var pieces = new System.Collections.Generic.List<LinearElement>();
            if (adjustElement1)
                pieces.Add(element1.GetPartialByDistances(0.0, x.DistanceAlong));
            pieces.Add(linEntranceSpiral1);
            pieces.Add(firstArc);
            pieces.Add(linExitSpiral1);
            pieces.Add(tangent);
            pieces.Add(linEntranceSpiral2);
            pieces.Add(secondArc);
            pieces.Add(linExitSpiral2);
            if (adjustElement2)
                pieces.Add(element2.GetPartialByDistances(y.DistanceAlong, element2.Length));
            // Drops the pieces that were not built. For example, if linExitSpiral1 is null, the
            // first arc meets the tangent directly.
            pieces.RemoveAll(piece => piece == null);
            // An empty list gives null rather than an empty complex. Otherwise the pieces are
            // joined within Base.__TOL__.
            return pieces.Count == 0 ? null : LinearComplex.CreateByComponents(pieces.ToArray(), true, false, Base.__TOL__);
        }
    }
}
