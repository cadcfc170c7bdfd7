// Natives of this mixed-mode assembly that its linear element wrappers call by plain names, declared without bodies
// (the native civil geometry engine is not in the tree): construction, point arrays, distances along, projection,
// stroking, offsets, extension, intersection, clone, reverse, areas, stationing regions and cant points.
using System.Runtime.CompilerServices;
using System.Security;
using Bentley;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Static holder of extern declarations only. Every member is internal, static and unsafe, so
    /// only code in this assembly, inside an unsafe context, can reach these entry points. No
    /// managed code runs between a caller and the native body, so every range, null and size check
    /// has to happen at the call site before the pointer or index is handed over.
    /// </summary>
    internal static class NativeLinearGeometry
    {
        /// <summary>
        /// Every declaration carries the same attributes. MethodImplOptions.Unmanaged marks the
        /// body as native code. PreserveSig keeps the signature exactly as declared, so the return
        /// value is the native result itself. SuppressUnmanagedCodeSecurity skips the runtime's
        /// per-call permission check for unmanaged code. This method hands back a raw
        /// ReleaseMarshaller pointer that the garbage collector does not track, so its lifetime is
        /// entirely up to whoever receives it.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe ReleaseMarshaller* CreateReleaseMarshaller();

        /// <summary>
        /// Returns a plain int for a point array. GetPoint, DeletePointByIndex and SetZForPoint
        /// take an int index that no managed code range-checks. Any bound on that index therefore
        /// has to come from the caller, and this is the count the array itself reports.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetCount(IBcLinearElPointArray* points);

        /// <summary>
        /// Takes only the array pointer and returns an int. Because of PreserveSig, that int
        /// arrives exactly as the native code produced it, so a caller that discards it gets no
        /// exception and no other signal about the outcome.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int SetAllDistancesAlong(IBcLinearElPointArray* points);

        /// <summary>
        /// Void, with the array pointer as its only target. Its whole effect lands on the native
        /// array itself, so counts or entries read before this call cannot be assumed current
        /// afterwards.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void RemoveDuplicates(IBcLinearElPointArray* points, double tolerance);

        /// <summary>
        /// horTolerance and variance are both double and go to native code in declared order.
        /// Swapping them at a call site still compiles, so callers should match the arguments to
        /// the parameter names.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void FilterByVertical(IBcLinearElPointArray* points, double horTolerance, double variance);

        /// <summary>
        /// Both arguments have the same pointer type, so reversing them compiles silently. Both
        /// arrays must stay alive for the whole call, since native code reads through both
        /// addresses.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void Merge(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints);

        /// <summary>
        /// The index goes to native code unchecked. A value outside the range reported by GetCount
        /// is not caught on the managed side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void DeletePointByIndex(IBcLinearElPointArray* points, int index);

        /// <summary>
        /// Void and takes only the array pointer. Any change it makes is to the array's stored
        /// entries, which GetPoint reports through its chordDistance and distanceAlong outputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void ResetToUseChordDistanceAlong(IBcLinearElPointArray* points);

        /// <summary>
        /// Takes two arrays plus a bool flag. The effect of the flag is decided entirely in native
        /// code, and this declaration gives the caller no result to inspect.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void GetZFromPointCollection(IBcLinearElPointArray* points, IBcLinearElPointArray* otherPoints, bool isMergeCollections);

        /// <summary>
        /// Addresses one entry by index with a single z value. Unlike OffsetZ, which takes one
        /// double for the whole array, this touches a chosen position, so the index must be valid
        /// for the array passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetZForPoint(IBcLinearElPointArray* points, int index, double z);

        /// <summary>
        /// One double applies to the array as a whole. There is no index parameter, so it cannot
        /// target a single entry the way SetZForPoint does.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void OffsetZ(IBcLinearElPointArray* points, double z);

        /// <summary>
        /// Takes no element or array pointer, so the length it hands over is not tied to any one
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetDefaultCircleChordReferenceLength(double chordRefLength);

        /// <summary>
        /// Two-argument overload with no tolerance. C# chooses between this and the next form by
        /// argument count, so adding or dropping the tolerance switches which native entry is bound
        /// rather than causing an error.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsEqual(IBcLinearEl* element1, IBcLinearEl* element2);

        /// <summary>
        /// Same comparison entry point but with an explicit tolerance, passed through as a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsEqual(IBcLinearEl* element1, IBcLinearEl* element2, double tolerance);

        /// <summary>
        /// Turns a plain element pointer into the profiled pointer type. C# pointer types do not
        /// convert into one another implicitly, so this call is the route from an IBcLinearEl* to
        /// GetPointsAtZ, IsZDefinedAtDistance, SetPointsZ, StrokeByProfileChord, GetPlanDefinition
        /// and GetProfileDefinition.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcProfiledLinearEl* GetAsProfiledElement(IBcLinearEl* element);

        /// <summary>
        /// Four-parameter overload. A call with three doubles after the element binds here; a call
        /// with two binds to the next one. distance, chordRefLength and ptToPtTolerance are all
        /// double, so the compiler cannot catch a swap between them.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromDistanceAlong(IBcLinearEl* element, double distance, double chordRefLength, double ptToPtTolerance);

        /// <summary>
        /// Three-parameter form without chordRefLength. Whatever reference length applies is
        /// settled in native code, not passed from here.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromDistanceAlong(IBcLinearEl* element, double distance, double ptToPtTolerance);

        /// <summary>
        /// Starts from a parameter value instead of a distance along. Together with
        /// GetParameterFromDistance and GetDistanceFromParameter, these functions let a value move
        /// between parameter, distance and chord spaces. For example, a distance D can go to a
        /// parameter via GetParameterFromDistance and that parameter to a chord distance here.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromParameter(IBcLinearEl* element, double parameter, double chordRefLength, double ptToPtTolerance);

        /// <summary>
        /// Same conversion as the previous declaration, minus chordRefLength. Overload choice again
        /// depends only on how many doubles follow the element pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetChordDistanceFromParameter(IBcLinearEl* element, double parameter, double ptToPtTolerance);

        /// <summary>
        /// Reverse direction of the chord conversions: a chord distance in, a distance along out.
        /// It takes the same chordRefLength and ptToPtTolerance pair as
        /// GetChordDistanceFromDistanceAlong.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceAlongFromChordDistance(IBcLinearEl* element, double chordDistance, double chordRefLength, double ptToPtTolerance);

        /// <summary>
        /// Three-parameter counterpart without a reference length. Dropping one double at a call
        /// site quietly selects this entry point.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceAlongFromChordDistance(IBcLinearEl* element, double chordDistance, double ptToPtTolerance);

        /// <summary>
        /// Parameter to distance along, with a point tolerance. GetParameterFromDistance takes the
        /// same element and tolerance in the opposite direction.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetDistanceFromParameter(IBcLinearEl* element, double parameter, double ptToPtTolerance);

        /// <summary>
        /// Length of an element with no tolerance argument. The next overload adds ptToPtTolerance,
        /// and the two are told apart only by argument count.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetLength(IBcLinearEl* element);

        /// <summary>
        /// Length overload that passes ptToPtTolerance to native code.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetLength(IBcLinearEl* element, double ptToPtTolerance);

        /// <summary>
        /// Takes only the element and returns a double, with no tolerance involved.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetParameterDifference(IBcLinearEl* element);

        /// <summary>
        /// Distance along to parameter, the inverse direction of GetDistanceFromParameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetParameterFromDistance(IBcLinearEl* element, double distance, double ptToPtTolerance);

        /// <summary>
        /// Returns a new element pointer, separate from the input. Because Reverse returns nothing
        /// and can only act on the element behind its pointer, keeping an unreversed copy means
        /// cloning before reversing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* Clone(IBcLinearEl* element);

        /// <summary>
        /// Void, and its only operand is the element pointer. Any change in direction happens to
        /// that element itself.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void Reverse(IBcLinearEl* element);

        /// <summary>
        /// Requires the closed-element pointer type. An IBcLinearEl* does not convert to
        /// IBcLinearElClosed* implicitly in C#, so only a pointer already typed as closed compiles
        /// here.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double CalculateArea(IBcLinearElClosed* element);

        /// <summary>
        /// Profile query keyed on an x value. It takes the vertical element type, IBcVLinearEl*,
        /// not the plan type.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsDefinedAtX(IBcVLinearEl* element, double x, double ptToPtTolerance);

        /// <summary>
        /// Returns a raw int. No enum is applied at this layer, so mapping the value to named
        /// spiral kinds is the caller's job.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetSpiralType(IBcLinearSpiral* spiral);

        /// <summary>
        /// Steps through a cant's points by returning a BcCantPoint* from the cant and the current
        /// point. That pointer is what GetCant, GetTransition, GetCurvatureBend, IsAdverse and
        /// IsScissors take.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BcCantPoint* GetNextCantPoint(BcCant* cant, BcCantPoint* current);

        /// <summary>
        /// Reads a double from a cant point. Its type matches the value parameter of AddCantPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetCant(BcCantPoint* point);

        /// <summary>
        /// Reads an int that mirrors the transition argument of AddCantPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetTransition(BcCantPoint* point);

        /// <summary>
        /// Reads an int that mirrors the curvature argument of AddCantPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetCurvatureBend(BcCantPoint* point);

        /// <summary>
        /// Reads a bool that mirrors the adverse argument of AddCantPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsAdverse(BcCantPoint* point);

        /// <summary>
        /// Reads a bool that mirrors the scissors argument of AddCantPoint. Together the five
        /// getters return the same types, in the same order, as AddCantPoint's per-point
        /// parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsScissors(BcCantPoint* point);

        /// <summary>
        /// Builds a native point array from a raw DPoint3d buffer and a count. Native code receives
        /// only the address, so a managed array must be pinned with fixed, and count must not
        /// exceed the buffer's length, or native code reads past its end.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* CreatePointArray(DPoint3d* points, int count);

        /// <summary>
        /// Hands an array pointer back to native code. The managed variable still holds the same
        /// address after the call, since nothing here clears it.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void ReleasePointArray(IBcLinearElPointArray* points);

        /// <summary>
        /// Reads one entry of a point array through twelve out parameters, all of which must appear
        /// at the call site; discards are allowed. The compiler treats every out as assigned after
        /// the call whatever the bool result, so values read after a false return are only what
        /// native code left there. The curvature output is itself a raw pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool GetPoint(IBcLinearElPointArray* points, int index, out DPoint3d coordinates, out double distanceAlong, out double offset, out DVector3d tangentVector, out BcCurvature* curvature, out double parameter, out double chordDistance, out int subComponentIndex, out bool isOnExtension, out DPoint3d pointOnExtension, out double distanceOnExtension, out double offsetOnExtension);

        /// <summary>
        /// Element counterpart of ReleasePointArray. It takes the typed element pointer, whereas
        /// Release takes any pointer as void*.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void ReleaseElement(IBcLinearEl* element);

        /// <summary>
        /// Returns a raw int for the element's geometric kind, without any enum applied here.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetGeometricType(IBcLinearEl* element);

        /// <summary>
        /// Projects a point onto an element and returns a point array, readable with GetCount and
        /// GetPoint. The all flag and the tolerance are passed through untouched.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* ProjectPointOnPerpendicular(IBcLinearEl* element, DPoint3d point, double tolerance, bool all);

        /// <summary>
        /// Same shape as ProjectPointOnPerpendicular: point, tolerance and all flag in, point array
        /// out.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* ProjectPointOnTangent(IBcLinearEl* element, DPoint3d point, double tolerance, bool all);

        /// <summary>
        /// Adds skewAngle and offset ahead of the tolerance. Four doubles come in a row after the
        /// point, so their order at the call site must match the declaration exactly.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* ProjectPointOnSkew(IBcLinearEl* element, DPoint3d point, double skewAngle, double offset, double tolerance, bool all);

        /// <summary>
        /// Returns a point array rather than a single point. Reading the result goes through
        /// GetPoint, which also reports offset, tangent and extension data for each entry.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetPointAtDistanceOffset(IBcLinearEl* element, double distance, double offset, double tolerance);

        /// <summary>
        /// Strokes an element into a point array. It takes a chord tolerance plus a point-to-point
        /// tolerance, both doubles in that order.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByChord(IBcLinearEl* element, double chordTolerance, double ptToPtTolerance);

        /// <summary>
        /// Like StrokeByChord but takes an existing point array as input. That array must stay
        /// valid during the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByChordOnPoints(IBcLinearEl* element, double chordTolerance, IBcLinearElPointArray* points);

        /// <summary>
        /// Strokes using only a point-to-point tolerance and returns a new point array.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByEndPoints(IBcLinearEl* element, double ptToPtTolerance);

        /// <summary>
        /// Takes a step value and an int stepMethod. The meaning of the int is set in native code,
        /// and no enum guards it on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByStep(IBcLinearEl* element, double stepValue, int stepMethod, double ptToPtTolerance);

        /// <summary>
        /// Reads count doubles through a raw pointer. The buffer must be pinned and hold at least
        /// count values, since native code sees only the address.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByDistances(IBcLinearEl* element, double* distances, int count, double ptToPtTolerance);

        /// <summary>
        /// Takes an int divisor instead of a distance, so the stroke density comes from a count
        /// rather than a length.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* StrokeByDivisor(IBcLinearEl* element, int divisorValue, double ptToPtTolerance);

        /// <summary>
        /// Writes the two corners of the element's extent into out parameters. C# requires both to
        /// be supplied at the call site.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void GetRange(IBcLinearEl* element, out DPoint3d low, out DPoint3d high);

        /// <summary>
        /// Returns the centroid as a DPoint3d by value, so the caller gets its own copy of the
        /// struct. A stroking tolerance is passed in.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DPoint3d GetCentroid(IBcLinearEl* element, double strokingTolerance);

        /// <summary>
        /// Returns a native intersection result, not points. Individual points come out through
        /// GetIntersectionPoint, which takes this pointer, an index and an onFirstElement flag.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElInters2d* Intersect(IBcLinearEl* element1, IBcLinearEl* element2, double ptToPtTolerance);

        /// <summary>
        /// Constant offset. It returns a new element pointer rather than changing the input.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetOffsetElement(IBcLinearEl* element, double offset, double ptToPtTolerance);

        /// <summary>
        /// Constant offset with a spiralized flag. Like GetOffsetElement, it returns an element
        /// pointer rather than acting in place.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetSpiralizedOffsetElement(IBcLinearEl* element, double offset, bool spiralized, double ptToPtTolerance);

        /// <summary>
        /// Takes separate begin and end offsets, so the offset can vary along the result.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetVariableOffsetElement(IBcLinearEl* element, double beginOffset, double endOffset, double ptToPtTolerance);

        /// <summary>
        /// Adjusts the start by a length and returns an element pointer. ExtendOrTrimEnd is its
        /// end-side twin with the same parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendOrTrimBegin(IBcLinearEl* element, double length, double ptToPtTolerance);

        /// <summary>
        /// End-side twin of ExtendOrTrimBegin, with identical parameter types.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendOrTrimEnd(IBcLinearEl* element, double length, double ptToPtTolerance);

        /// <summary>
        /// Begin-side variant with "ByLine" in its name. Its signature matches ExtendOrTrimBegin
        /// exactly, so the two can be swapped at a call site without a compile error.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendBeginByLineOrTrim(IBcLinearEl* element, double length, double ptToPtTolerance);

        /// <summary>
        /// End-side counterpart of ExtendBeginByLineOrTrim, again with a signature identical to its
        /// plain twin.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendEndByLineOrTrim(IBcLinearEl* element, double length, double ptToPtTolerance);

        /// <summary>
        /// Uses a target DPoint3d instead of a length for the start side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendOrTrimBeginByPoint(IBcLinearEl* element, DPoint3d point, double ptToPtTolerance);

        /// <summary>
        /// Uses a target DPoint3d instead of a length for the end side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ExtendOrTrimEndByPoint(IBcLinearEl* element, DPoint3d point, double ptToPtTolerance);

        /// <summary>
        /// Takes start and end distances and returns a separate element pointer for that span.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetPartialByDistances(IBcLinearEl* element, double startDistance, double endDistance, double ptToPtTolerance);

        /// <summary>
        /// Takes void*, to which any C# pointer type converts implicitly. Any of the native pointer
        /// types used here can therefore be passed without a cast.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void AddRef(void* native);

        /// <summary>
        /// Also takes void*, so the compiler cannot tell which native type is being passed. The
        /// caller must make sure the pointer matches what the native side expects.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void Release(void* native);

        /// <summary>
        /// Reads from an IBcLinearElInters2d* produced by Intersect. The onFirstElement flag picks
        /// which of the two intersected elements the returned point array refers to.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetIntersectionPoint(IBcLinearElInters2d* intersections, int index, bool onFirstElement);

        /// <summary>
        /// Starts a region list from a total length and a useNames flag. The returned pointer is
        /// the handle every RegionList function below takes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcRegionList* CreateRegionList(double totalLength, bool useNames);

        /// <summary>
        /// Adds a region at an absolute station with an equivalent station and a name. The name is
        /// a raw char* carrying no length, so its characters must mark their own end, and a string
        /// must be pinned with fixed for the duration.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void RegionListAdd(IBcRegionList* regions, double absoluteStation, double equivalentStation, char* name);

        /// <summary>
        /// Returns the number of regions as a plain int. RegionListGetNameFromIndex,
        /// RegionListGetStartingStation and the other index-taking calls get no managed range
        /// check.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int RegionListGetCount(IBcRegionList* regions);

        /// <summary>
        /// Maps an absolute station to a station and region pair through two outs. That pair has
        /// exactly the shape RegionListGetAbsStation takes as its station and region arguments, so
        /// one call's outputs can feed the other for a round trip.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void RegionListGetStationRegion(IBcRegionList* regions, double absoluteStation, double epsilon, out double station, out int region);

        /// <summary>
        /// Name-to-index lookup over a pinned char* with no length argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int RegionListGetIndexFromName(IBcRegionList* regions, char* name);

        /// <summary>
        /// Returns a raw char* for a region index. The declaration says nothing about who owns that
        /// memory.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe char* RegionListGetNameFromIndex(IBcRegionList* regions, int index);

        /// <summary>
        /// Converts a station plus region back to an absolute station. The fixRegion flag is passed
        /// through to native code.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double RegionListGetAbsStation(IBcRegionList* regions, double station, int region, bool fixRegion);

        /// <summary>
        /// Writes up to maxCount region indices into a caller buffer of ints. That buffer must be
        /// pinned and hold at least maxCount entries, since native code sees only its address.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int RegionListGetRegionsContainingStation(IBcRegionList* regions, double station, int* indices, int maxCount);

        /// <summary>
        /// Per-region query by index that returns the region's starting value on the absolute
        /// scale.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double RegionListGetStartingAbsoluteStation(IBcRegionList* regions, int region);

        /// <summary>
        /// Per-region query by index that returns the starting station rather than the absolute
        /// station.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double RegionListGetStartingStation(IBcRegionList* regions, int region);

        /// <summary>
        /// Takes an absolute station rather than a region index, so the region is found from the
        /// position instead of being named.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double RegionListGetStartingStationFromAbsStation(IBcRegionList* regions, double absoluteStation);

        /// <summary>
        /// Takes an absolute station and returns a length measured from the list's start.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double RegionListGetLengthFromStartToAbsStation(IBcRegionList* regions, double absoluteStation);

        /// <summary>
        /// Builds a line from two points plus a tolerance. All DPoint3d arguments here are passed
        /// by value, so the caller's structs are not touched.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearLine* CreateLine(DPoint3d startPoint, DPoint3d endPoint, double tolerance);

        /// <summary>
        /// Start point with a direction and distance. The direction is a single double, the same
        /// form GetLineDirection returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearLine* CreateLineByStartPointDirectionDistance(DPoint3d startPoint, double direction, double distance);

        /// <summary>
        /// Same inputs as the start-point form but anchored at the end point. Swapping these two
        /// calls compiles silently, since their signatures match.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearLine* CreateLineByEndPointDirectionDistance(DPoint3d endPoint, double direction, double distance);

        /// <summary>
        /// Direction given as a DPoint3d tangent instead of a double angle.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearLine* CreateLineByStartPointTangentDistance(DPoint3d startPoint, DPoint3d tangent, double distance);

        /// <summary>
        /// End-anchored twin of CreateLineByStartPointTangentDistance, with an identical signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearLine* CreateLineByEndPointTangentDistance(DPoint3d endPoint, DPoint3d tangent, double distance);

        /// <summary>
        /// Arc from a center, radius, start direction and sweep angle. Unlike the otherwise similar
        /// SweepAngleRotationDirection form, it takes a tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterRadiusStartDirectionSweepAngle(DPoint3d center, double radius, double startDirection, double sweepAngle, double tolerance);

        /// <summary>
        /// Arc from two end points with a radius and a sweep angle, with no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointRadiusSweepAngle(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle);

        /// <summary>
        /// Arc fixed by three points. All three are DPoint3d, so their order (start, end, thru)
        /// must be kept at the call site.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointThruPoint(DPoint3d startPoint, DPoint3d endPoint, DPoint3d thruPoint);

        /// <summary>
        /// Uses an int hand for the rotation direction. No enum restricts the values on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointRadiusRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double radius, int hand);

        /// <summary>
        /// Adds a start direction, the int hand and a tolerance to the two end points.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointStartDirectionRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double startDirection, int hand, double tolerance);

        /// <summary>
        /// Uses an end direction instead of a start direction and takes no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointEndDirectionRotationDirection(DPoint3d startPoint, DPoint3d endPoint, double endDirection, int hand);

        /// <summary>
        /// Center plus both end points, with the int hand choosing the rotation and a tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterStartPointEndPointRotationDirection(DPoint3d center, DPoint3d startPoint, DPoint3d endPoint, int hand, double tolerance);

        /// <summary>
        /// Center and radius with both directions and the int hand.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterRadiusStartDirectionEndDirectionRotationDirection(DPoint3d center, double radius, double startDirection, double endDirection, int hand);

        /// <summary>
        /// Center and radius with a start direction, sweep angle and int hand, but unlike
        /// CreateArcByCenterRadiusStartDirectionSweepAngle, no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterRadiusStartDirectionSweepAngleRotationDirection(DPoint3d center, double radius, double startDirection, double sweepAngle, int hand);

        /// <summary>
        /// End-direction counterpart of the previous declaration, with the same parameter types.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterRadiusEndDirectionSweepAngleRotationDirection(DPoint3d center, double radius, double endDirection, double sweepAngle, int hand);

        /// <summary>
        /// Anchored at the end point rather than the center, with the same direction, sweep and
        /// hand inputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByEndPointRadiusEndDirectionSweepAngleRotationDirection(DPoint3d endPoint, double radius, double endDirection, double sweepAngle, int hand);

        /// <summary>
        /// Anchored at the start point, with the start direction, sweep angle and int hand.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointRadiusStartDirectionSweepAngleRotationDirection(DPoint3d startPoint, double radius, double startDirection, double sweepAngle, int hand);

        /// <summary>
        /// Three DPoint3d arguments in the order start, PI point, end. Reordering them still
        /// compiles.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointPIPointEndPoint(DPoint3d startPoint, DPoint3d piPoint, DPoint3d endPoint);

        /// <summary>
        /// Two points plus an end tangent direction given as a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointEndTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double endTangentDirection);

        /// <summary>
        /// Two points plus a start tangent direction. Its signature is identical to the end-tangent
        /// form, so the method name alone separates them.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByStartPointEndPointStartTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection);

        /// <summary>
        /// Center, radius and start direction, with the arc's extent given as a length rather than
        /// a sweep angle.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearCircle* CreateArcByCenterRadiusStartDirectionArcLength(DPoint3d center, double radius, double startDirection, double arcLength);

        /// <summary>
        /// Reads the sweep angle of a circle-typed pointer as a double.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetSweepAngle(IBcLinearCircle* arc);

        /// <summary>
        /// Returns a new element pointer built from a closed arc. The keepDirection flag is passed
        /// through to native code.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* ReplaceClosedArcWithComplex(IBcLinearEl* element, bool keepDirection);

        /// <summary>
        /// Center and radius only. It returns the closed circle pointer type, which is the type
        /// CalculateArea and IsClockWise can take only after being converted to IBcLinearElClosed*,
        /// since C# offers no implicit conversion between pointer types.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearClosedCircle* CreateCircle(DPoint3d center, double radius);

        /// <summary>
        /// A single entry point serves both flat and 3d strings through the is3d flag. The point
        /// buffer must be pinned and hold count entries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* CreateLineString(DPoint3d* points, int count, double tolerance, bool checkXYLength, bool is3d);

        /// <summary>
        /// Fills a caller buffer with up to maxCount vertices and returns an int. GetVertexCount
        /// supplies a count for sizing that buffer, and the buffer must be pinned while native code
        /// writes into it.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetVertices(IBcLinearEl* element, DPoint3d* points, int maxCount);

        /// <summary>
        /// Returns an int suited to sizing the buffer passed to GetVertices.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetVertexCount(IBcLinearEl* element);

        /// <summary>
        /// Receives the address of a caller's pointer variable, so native code can write the new
        /// element pointer into it, and returns an int. The int type argument is not checked
        /// against any enum here.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int InitializeSpiral(IBcLinearEl** spiral, DPoint3d startPoint, double startRadius, double endRadius, double length, double startAngle, int type);

        /// <summary>
        /// Spiral-typed clone that returns an IBcLinearSpiral*. It is separate from the general
        /// Clone, which takes and returns IBcLinearEl*.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearSpiral* CloneSpiral(IBcLinearSpiral* spiral);

        /// <summary>
        /// Reads one double from a spiral.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetSpiralConstant(IBcLinearSpiral* spiral);

        /// <summary>
        /// Returns a DPoint3d by value from a spiral.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DPoint3d GetSpiralIntrinsicPoint(IBcLinearSpiral* spiral);

        /// <summary>
        /// Takes an array of count element pointers plus checkConnection, allowGap and tolerance.
        /// The pointer array must stay pinned and hold at least count entries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearComplex* CreateComplex(IBcLinearEl** components, int count, bool checkConnection, bool allowGap, double tolerance);

        /// <summary>
        /// Returns the number of components as an int. GetComplexComponent's index is not
        /// range-checked on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetComplexCount(IBcLinearEl* complex);

        /// <summary>
        /// Returns the component pointer at an index. Nothing here signals whether the caller owns
        /// it.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetComplexComponent(IBcLinearEl* complex, int index);

        /// <summary>
        /// Builds a vertical element from a station span and a pinned point buffer with count
        /// entries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearEl* CreateProfileFromStations(double startStation, double endStation, DPoint3d* points, int count);

        /// <summary>
        /// Profile line from two points, returning the vertical line type.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearLine* CreateProfileLine(DPoint3d startPoint, DPoint3d endPoint);

        /// <summary>
        /// Profile line from a start point, a grade and a length. grade and length are both double,
        /// so their order matters.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearLine* CreateProfileLineByGrade(DPoint3d startPoint, double grade, double length);

        /// <summary>
        /// Parabola from a point, two tangent points and a length.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearParabola* CreateProfileParabolaByTangents(DPoint3d point, DPoint3d startTangent, DPoint3d endTangent, double length);

        /// <summary>
        /// Parabola from a vertex, a coefficient and a parameter range given as startParameter then
        /// endParameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearParabola* CreateProfileParabola(DPoint3d vertex, double coefficient, double startParameter, double endParameter);

        /// <summary>
        /// Profile arc from two points, a radius and a sweep angle.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearCircle* CreateProfileArcByStartPointEndPointRadiusSweepAngle(DPoint3d startPoint, DPoint3d endPoint, double radius, double sweepAngle);

        /// <summary>
        /// Profile arc from a center, radius, start direction and sweep angle. Unlike the plan
        /// version, it takes no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearCircle* CreateProfileArcByCenterRadiusStartDirectionSweepAngle(DPoint3d center, double radius, double startDirection, double sweepAngle);

        /// <summary>
        /// Profile arc from two points and a start tangent direction.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearCircle* CreateProfileArcByStartPointEndPointStartTangentDirection(DPoint3d startPoint, DPoint3d endPoint, double startTangentDirection);

        /// <summary>
        /// Takes a signed radius, so the sign is part of the input, together with a parameter
        /// range.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearCircle* CreateProfileArcByCenterSignedRadiusParameters(DPoint3d center, double signedRadius, double startParameter, double endParameter);

        /// <summary>
        /// Profile arc from a VPI point, two tangent points and a radius.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearCircle* CreateProfileArcByVPITangentsRadius(DPoint3d vpi, DPoint3d leftTangent, DPoint3d rightTangent, double radius);

        /// <summary>
        /// Builds a profile complex from count vertical element pointers in a pinned array.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearComplex* CreateProfileComplex(IBcVLinearEl** components, int count);

        /// <summary>
        /// Returns a new vertical element from an existing one, a point, a length and a shim value.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearEl* CreateTangentParabola(IBcVLinearEl* element, DPoint3d point, double length, double shim);

        /// <summary>
        /// Writes up to maxCount result pointers into a caller array and returns an int. The array
        /// must hold at least maxCount slots.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int CreateTangentParabolasTwoElementsByRadius(IBcVLinearEl* element1, IBcVLinearEl* element2, double k, IBcVLinearEl** results, int maxCount);

        /// <summary>
        /// Slope at an x value, with a tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetProfileSlopeAtX(IBcVLinearEl* element, double x, double tolerance);

        /// <summary>
        /// Returns a BcCurvature pointer at an x value, the same type GetPoint reports through its
        /// curvature output.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BcCurvature* GetProfileCurvatureAtX(IBcVLinearEl* element, double x, double tolerance);

        /// <summary>
        /// Returns a point array for a y value. Its entries are read with GetCount and GetPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetProfilePointsAtY(IBcVLinearEl* element, double y, double tolerance);

        /// <summary>
        /// Returns a point array, not a single point, for an x value.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetProfilePointAtX(IBcVLinearEl* element, double x, double tolerance);

        /// <summary>
        /// Takes a plain element pointer with an int mode and an endPoints flag, and returns a
        /// point array.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetProfileHighLowPoints(IBcLinearEl* element, int mode, bool endPoints, double tolerance);

        /// <summary>
        /// The atBegin flag chooses which end changes. The result is a new vertical element
        /// pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearEl* ExtendOrTrimByPointByVerticalProjection(IBcVLinearEl* element, DPoint3d point, bool atBegin, double tolerance);

        /// <summary>
        /// Like GetPointAtDistanceOffset but keyed on a parameter, with no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetPointAtParameterOffset(IBcLinearEl* element, double parameter, double offset);

        /// <summary>
        /// The int which selects the value returned. No enum restricts it on this side.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetProfileArcValue(IBcVLinearCircle* arc, int which);

        /// <summary>
        /// Parabola counterpart of GetProfileArcValue, with the same int selector.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetParabolaValue(IBcVLinearParabola* parabola, int which);

        /// <summary>
        /// Returns a DPoint3d by value from a parabola.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DPoint3d GetParabolaSummit(IBcVLinearParabola* parabola);

        /// <summary>
        /// Returns a double from a vertical element alone, with no tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double ProjectedLength(IBcVLinearEl* element);

        /// <summary>
        /// Takes the profiled pointer type that GetAsProfiledElement produces, and returns a point
        /// array for a z value.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearElPointArray* GetPointsAtZ(IBcProfiledLinearEl* element, double z, double tolerance);

        /// <summary>
        /// Profiled query at a distance, with a tolerance.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsZDefinedAtDistance(IBcProfiledLinearEl* element, double distance, double tolerance);

        /// <summary>
        /// Writes into a caller-supplied point array using the profiled element. That array must
        /// stay valid during the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetPointsZ(IBcProfiledLinearEl* element, IBcLinearElPointArray* points, double tolerance);

        /// <summary>
        /// Profile-chord stroking into an existing point array that the caller passes in.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void StrokeByProfileChord(IBcProfiledLinearEl* element, double profileStroke, IBcLinearElPointArray* points);

        /// <summary>
        /// Returns the plan element from a profiled element. GetProfileDefinition returns the
        /// vertical part.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetPlanDefinition(IBcProfiledLinearEl* element);

        /// <summary>
        /// Vertical counterpart of GetPlanDefinition. Together the two split a profiled element
        /// into its plan and profile parts.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearEl* GetProfileDefinition(IBcProfiledLinearEl* element);

        /// <summary>
        /// Requires the closed pointer type, like CalculateArea.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsClockWise(IBcLinearElClosed* element);

        /// <summary>
        /// Takes both a stroking tolerance and a general tolerance as doubles, so their order
        /// matters.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetBestApproximatedArea(IBcLinearElClosed* element, double strokingTolerance, double tolerance);

        /// <summary>
        /// Creates a cant from a center-to-center value and an int rotateAbout. The returned
        /// pointer is what AddCantPoint and GetNextCantPoint take.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BcCant* CreateCant(double centerToCenter, int rotateAbout);

        /// <summary>
        /// Adds one point to a cant. Its parameters match the types the cant point getters return:
        /// a double value, two ints, then two bools.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void AddCantPoint(BcCant* cant, double station, double value, int transition, int curvature, bool adverse, bool scissors);

        /// <summary>
        /// Points and tangents are passed as buffers, each with its own count. endsRadius is a raw
        /// double pointer with no count. Four bools follow in a row, so a swap between them still
        /// compiles.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearBSpline* CreateBSpline(DPoint3d* points, int pointCount, DVector3d* tangents, int tangentCount, double* endsRadius, bool closedCurve, bool colinearTangents, bool chordLenTangents, bool naturalTangents);

        /// <summary>
        /// Returns an int bounding the index passed to GetBSplinePole.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int GetBSplinePoleCount(IBcLinearBSpline* spline);

        /// <summary>
        /// Returns the pole as a DPoint3d by value and its weight through an out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DPoint3d GetBSplinePole(IBcLinearBSpline* spline, int index, out double weight);

        /// <summary>
        /// Reads a collection member by index, reporting originalIndex, isReversed and isGap
        /// through outs. The compiler treats all three as assigned whatever native code wrote.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcLinearEl* GetCollectionMember(BCLINEARELCOLLECTION* collection, int index, out int originalIndex, out bool isReversed, out bool isGap);

        /// <summary>
        /// Reads the flag that SetChordDefined writes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe bool IsChordDefined(IBcLinearCircle* arc);

        /// <summary>
        /// Writes the flag that IsChordDefined reads.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void SetChordDefined(IBcLinearCircle* arc, bool chordDefined);

        /// <summary>
        /// Takes back a collection pointer from CreateCollection or CreateJoinCoincidentCollection.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe void ReleaseCollection(BCLINEARELCOLLECTION* collection);

        /// <summary>
        /// Returns an empty-argument-built collection pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BCLINEARELCOLLECTION* CreateCollection();

        /// <summary>
        /// Takes a collection and a tolerance and returns a separate collection pointer. The input
        /// is not replaced.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe BCLINEARELCOLLECTION* CreateJoinCoincidentCollection(BCLINEARELCOLLECTION* collection, double tolerance);

        /// <summary>
        /// Builds a profile line string from a pinned point buffer with count entries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe IBcVLinearLineString* CreateProfileLineString(DPoint3d* points, int count);

        /// <summary>
        /// Plan-arc counterpart of GetProfileArcValue, using the same int selector pattern.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetArcValue(IBcLinearCircle* arc, int which);

        /// <summary>
        /// Returns an arc's center as a DPoint3d by value.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe DPoint3d GetArcCenter(IBcLinearCircle* arc);

        /// <summary>
        /// Returns a line's direction as one double, the same form
        /// CreateLineByStartPointDirectionDistance takes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe double GetLineDirection(IBcLinearLine* line);

    }
}
