/*
 * Managed wrappers around native linear geometry. LinearPointCollection holds a pointer to a
 * native point array and passes each edit (duplicate removal, merging, Z changes, distance resets)
 * straight to NativeLinearGeometry. LinearElement holds a pointer to a native element and offers
 * distance, parameter and chord conversions, projections, stroking, offsets, trims and
 * intersections. Most overloads only fill in Base.__TOL__ as the tolerance and forward to an
 * overload that takes it explicitly. After each native call, GC.KeepAlive(this) keeps the wrapper
 * alive until the call returns, and disposal goes through Dispose(bool) to ReleaseOnDispose or
 * ReleaseOnFinalize.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
    {
        public partial class LinearPointCollection : System.Collections.IEnumerable,
            System.Collections.Generic.IEnumerable<LinearPoint>, IDisposable
        {
            /// <summary>
            /// Set per collection but not read by any member here; the native array itself is
            /// reached through m_linearPointsP.
            /// </summary>
            private unsafe ReleaseMarshaller* m_marshaller;
            /// <summary>
            /// Back-reference to the element the points belong to; it is assigned by
            /// SetLinearElement and exposed by the LinearElement property.
            /// </summary>
            private LinearElement m_Element;

            private unsafe IBcLinearElPointArray* m_linearPointsP;

            /// <summary>
            /// Returns the raw pointer without GC.KeepAlive, so a caller using the pointer must
            /// keep this collection reachable and undisposed for as long as it does.
            /// </summary>
            public unsafe IBcLinearElPointArray* GetNativePointArray()
            {
                return m_linearPointsP;
            }

            /// <summary>
            /// Copies the pointer to a local and passes the native int result back unchanged; the
            /// KeepAlive after the call keeps the array owner alive while native code runs.
            /// </summary>
            public unsafe int SetAllDistancesAlong()
            {
            IBcLinearElPointArray* m_linearPointsP2 = this.m_linearPointsP;
            int result = NativeLinearGeometry.SetAllDistancesAlong(m_linearPointsP2);
            GC.KeepAlive(this);
            return result;
            }

            /// <summary>
            /// IndexerName makes other .NET languages see this indexer as a property called Points;
            /// C# callers still write collection[i], which forwards to Item(i).
            /// </summary>
            [System.Runtime.CompilerServices.IndexerName("Points")]
            public LinearPoint this[int i] => this.Item(i);

            public int Count
            {
                get
                {
                    unsafe
                    {
                        // Asks the native array every time rather than caching, so Count reflects
                        // deletions and merges made through the other methods immediately.
                        int result = NativeLinearGeometry.GetCount(this.m_linearPointsP);
                        GC.KeepAlive(this);
                        return result;
                    }
                }
            }

            /// <summary>
            /// Builds an array of each point's PointOnExtension rather than its plain coordinates.
            /// The array is sized from the native count before iteration starts.
            /// </summary>
            public unsafe DPoint3d[] GetVerticesWithExtension()
            {
                int pointCount = NativeLinearGeometry.GetCount(this.m_linearPointsP);
                DPoint3d[] vertices = new DPoint3d[pointCount];
                System.Collections.IEnumerator enumerator = this.GetEnumerator();
                enumerator.Reset();
                // Starts at -1 and is incremented before use, so the first point lands at index 0;
                // for three points the writes go to indices 0, 1 and 2.
                int pointIndex = -1;
                if (enumerator.MoveNext())
                {
                    do
                    {
                        ++pointIndex;
                        // The non-generic enumerator returns object, hence the as-cast back to
                        // LinearPoint.
                        LinearPoint linearPoint = enumerator.Current as LinearPoint;
                        DPoint3d pointOnExtension = linearPoint.PointOnExtension;
                        vertices[pointIndex] = pointOnExtension;
                    }
                    while (enumerator.MoveNext());
                }
                GC.KeepAlive(this);
                return vertices;
            }

            public LinearElement LinearElement => this.m_Element;

            /// <summary>
            /// Internal so that only code in this assembly can attach the owning element.
            /// </summary>
            internal void SetLinearElement(LinearElement element)
            {
                this.m_Element = element;
            }

            public unsafe void RemoveDuplicates(double tolerance)
            {
                NativeLinearGeometry.RemoveDuplicates(this.m_linearPointsP, tolerance);
                GC.KeepAlive(this);
            }

            public unsafe void FilterByVertical(double horTolerance, double variance)
            {
                NativeLinearGeometry.FilterByVertical(this.m_linearPointsP, horTolerance, variance);
                GC.KeepAlive(this);
            }

            /// <summary>
            /// Both native arrays are handed to native code, so both wrappers are kept alive until
            /// the call returns, not just this one.
            /// </summary>
            public unsafe void Merge(LinearPointCollection otherCollection)
            {
                NativeLinearGeometry.Merge(m_linearPointsP, otherCollection.m_linearPointsP);
                GC.KeepAlive(otherCollection);
                GC.KeepAlive(this);
            }

            public unsafe void DeletePointByIndex(int index)
            {
                NativeLinearGeometry.DeletePointByIndex(m_linearPointsP, index);
                GC.KeepAlive(this);
            }

            public unsafe void ResetToUseChordDistanceAlong()
            {
                NativeLinearGeometry.ResetToUseChordDistanceAlong(m_linearPointsP);
                GC.KeepAlive(this);
            }

            /// <summary>
            /// Passes the other collection's native array in as the source and the flag straight
            /// through; both wrappers are kept alive for the duration of the native call.
            /// </summary>
            public unsafe void GetZFromPointCollection(LinearPointCollection otherCollection, bool isMergeCollections)
            {
                NativeLinearGeometry.GetZFromPointCollection(m_linearPointsP, otherCollection.m_linearPointsP, isMergeCollections);
                GC.KeepAlive(otherCollection);
                GC.KeepAlive(this);
            }

            public unsafe void SetZForPoint(int index, double z)
            {
                NativeLinearGeometry.SetZForPoint(m_linearPointsP, index, z);
                GC.KeepAlive(this);
            }

            public unsafe void OffsetZ(double z)
            {
                NativeLinearGeometry.OffsetZ(m_linearPointsP, z);
                GC.KeepAlive(this);
            }

            /// <summary>
            /// The non-generic and generic enumeration paths both create the same
            /// LinearPointEnumerator over this collection.
            /// </summary>
            public virtual System.Collections.IEnumerator GetEnumerator()
            {
                return new LinearPointEnumerator(this);
            }

            public virtual System.Collections.Generic.IEnumerator<LinearPoint> GetEnumerator2()
            {
                return new LinearPointEnumerator(this);
            }

            /// <summary>
            /// Explicit IEnumerable&lt;LinearPoint&gt; implementation routes to GetEnumerator2, so
            /// foreach over the generic interface yields typed LinearPoint values.
            /// </summary>
            System.Collections.Generic.IEnumerator<LinearPoint> System.Collections.Generic.IEnumerable<LinearPoint>.GetEnumerator()
            {
                return this.GetEnumerator2();
            }

            /// <summary>
            /// With disposing true the call comes from Dispose() and runs ReleaseOnDispose; with
            /// false it runs ReleaseOnFinalize. The attribute lets catch blocks in this method see
            /// corrupted-state exceptions.
            /// </summary>
            [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
            protected unsafe virtual void Dispose(bool disposing)
            {
                if (disposing)
                {
                    ReleaseOnDispose();
                    return;
                }
                ReleaseOnFinalize();
                return;
            }

            public void Dispose()
            {
                this.Dispose(true);
                // The finalizer is suppressed because the release has already run through the
                // disposing path.
                GC.SuppressFinalize(this);
            }

            /// <summary>
            /// Enumerates by position: location indexes into the collection and each Current
            /// fetches Item(location) afresh, so no point is copied ahead of time.
            /// </summary>
            private class LinearPointEnumerator : System.Collections.IEnumerator,
                System.Collections.Generic.IEnumerator<LinearPoint>
            {
                private LinearPointCollection theLinearPoints;

                private int location;

                public LinearPointEnumerator(LinearPointCollection theLineStrings)
                {
                    this.theLinearPoints = theLineStrings;
                    // Starts before the first element so that the first MoveNext moves to index 0.
                    this.location = -1;
                }

                private void ReleaseOnFinalize()
                {
                }

                private void ReleaseOnDispose()
                {
                }

                public virtual bool MoveNext()
                {
                    location++;
                    // Re-reads Count on every step, so deleting points during enumeration shortens
                    // the walk. With Count 2, the calls move location to 0, 1 and 2 and return
                    // true, true and false.
                    return location < theLinearPoints.Count;
                }

                public virtual Object Current => ((System.Collections.Generic.IEnumerator<LinearPoint>)this).Current;

                LinearPoint System.Collections.Generic.IEnumerator<LinearPoint>.Current
                {
                    get
                    {
                        // Valid only for 0 <= location < Count; reading Current before the first
                        // MoveNext, or after MoveNext has returned false, throws
                        // InvalidOperationException.
                        if (location >= 0)
                        {
                            int i = location;
                            if (i < theLinearPoints.Count)
                            {
                                return theLinearPoints.Item(i);
                            }
                        }

                        throw new InvalidOperationException(
                            "The enumerator is either before the first element or after the last element");
                    }
                }


                /// <summary>
                /// Returns to the before-first position, so the next MoveNext yields index 0 again.
                /// </summary>
                public virtual void Reset()
                {
                    location = -1;
                }
                
                /// <summary>
                /// Same split as the collection's Dispose(bool), but both release methods of the
                /// enumerator are empty, so disposing it releases nothing.
                /// </summary>
                [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
                protected unsafe virtual void Dispose(bool disposing)
                {
                    if (disposing)
                    {
                        ReleaseOnDispose();
                    }
                    else
                    {
                        ReleaseOnFinalize();
                    }
                }

                public void Dispose()
                {
                    this.Dispose(true);
                    GC.SuppressFinalize(this);
                }
            }
        }

        public abstract partial class LinearElement : IDisposable
        {
            /// <summary>
            /// Subclasses provide cloning and visitor dispatch, so each concrete element type
            /// decides its own copy and Accept behaviour.
            /// </summary>
            protected abstract LinearElement CloneInternal();
            public abstract void Accept(LinearElementVisitor visitor);

            private bool m_isDisposed = false;

            /// <summary>
            /// Shared counters across all instances: s_nextId gives each new element the next id
            /// starting at 1, and s_allocated counts constructions.
            /// </summary>
            private static int s_nextId = 1;
            private static int s_allocated = 0;
            private int m_id;
            
            public int TraceID => m_id;

            /// <summary>
            /// Native element this wrapper fronts; it is set through SetBcLinearEl and read through
            /// the virtual getBcLinearEl, which subclasses may override.
            /// </summary>
            private unsafe IBcLinearEl* m_nativeEl;
            private unsafe ReleaseMarshaller* m_marshaller;

            /// <summary>
            /// Virtual so a subclass can supply a different native pointer; every native call in
            /// this class gets its pointer through here.
            /// </summary>
            protected unsafe virtual IBcLinearEl* getBcLinearEl()
            {
                return m_nativeEl;
            }

            protected unsafe void SetBcLinearEl(IBcLinearEl* linearEl)
            {
                AttachNativeElement(linearEl);
            }

            /// <summary>
            /// Chains to the parameterless constructor first, so the marshaller and id already
            /// exist. If attaching the native element throws, the finally block disposes the partly
            /// built object before the exception propagates.
            /// </summary>
            unsafe protected LinearElement(IBcLinearEl* linearElP) : this()
            {
                var success = false;
                try
                {
                    SetBcLinearEl(linearElP);
                    success = true;
                }
                finally
                {
                    if (!success)
                        this.Dispose();
                }
            }

            /// <summary>
            /// Creates the release marshaller and takes the next trace id. For example, the third
            /// element constructed gets TraceID 3, and s_allocated rises to 3.
            /// </summary>
            unsafe protected LinearElement()
            {
                this.m_marshaller = NativeLinearGeometry.CreateReleaseMarshaller();
                m_id = s_nextId++;
                s_allocated++;
                GC.KeepAlive(this);
            }

            /// <summary>
            /// Default answer for IsClosed; subclasses override it to report closure of their own
            /// geometry.
            /// </summary>
            protected virtual bool _IsClosed()
                {
                    return false;
                }

            /// <summary>
            /// Returns null when the native side reports no profiled form; otherwise the native
            /// result is wrapped in a new ProfiledElementInternal.
            /// </summary>
            public unsafe ProfiledElement GetAsProfiledElement()
            {
                var pE = getBcLinearEl();
                var result = NativeLinearGeometry.GetAsProfiledElement(pE);
                GC.KeepAlive(this);
                if( result==null )
                 return null;

                return new ProfiledElementInternal( result );

            }

            /// <summary>
            /// Maps a native pointer to a managed wrapper: a null pointer gives null, and anything
            /// else is handed to the factory singleton, which picks the concrete type.
            /// </summary>
            public static unsafe LinearElement CreateManagedGeometry(IBcLinearEl* elemP)
            {
                if (elemP == null)
                    return null;
                else
                    return ManagedFactory.GetInstance().Make(elemP);
            }

            /// <summary>
            /// A negative parameter is returned as-is without calling native code, so -1 comes back
            /// as -1. Non-negative values are converted using the caller's tolerance.
            /// </summary>
            internal unsafe double GetDistanceFromParameter(double parameter, double ptToPtTolerance)
            {
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetDistanceFromParameter(bcLinearEl, parameter, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            /// <summary>
            /// Same conversion as the internal overload, but with Base.__TOL__ as the
            /// point-to-point tolerance; negative parameters still pass straight through.
            /// </summary>
            public unsafe double GetDistanceFromParameter(double parameter)
            {
                double ptToPtTolerance = Base.__TOL__;
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetDistanceFromParameter(bcLinearEl, parameter, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            /// <summary>
            /// Converts a parameter to a chord distance measured against chordRefLength; negative
            /// parameters are returned unchanged and never reach native code.
            /// </summary>
            public unsafe double GetChordDistanceFromParameter(double parameter, double chordRefLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetChordDistanceFromParameter(bcLinearEl, parameter, chordRefLength, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            /// <summary>
            /// Omits chordRefLength, so the reference length is left to the native overload that
            /// takes no such argument.
            /// </summary>
            public unsafe double GetChordDistanceFromParameter(double parameter)
            {
                double ptToPtTolerance = Base.__TOL__;
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetChordDistanceFromParameter(bcLinearEl, parameter, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }
            /// <summary>
            /// Unlike the parameter-based conversions there is no negative guard here, so any
            /// distance, negative ones included, is passed to native code.
            /// </summary>
            public unsafe double GetChordDistanceFromDistanceAlong(double distance, double chordRefLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetChordDistanceFromDistanceAlong(bcLinearEl, distance, chordRefLength, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            public unsafe double GetChordDistanceFromDistanceAlong(double distance)
            {
                double ptToPtTolerance = Base.__TOL__;
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetChordDistanceFromDistanceAlong(bcLinearEl, distance, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Inverse of GetChordDistanceFromDistanceAlong: it maps a chord distance back to
            /// distance along, using the given reference length and the default tolerance.
            /// </summary>
            public unsafe double GetDistanceAlongFromChordDistance(double chordDistance, double chordRefLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetDistanceAlongFromChordDistance(bcLinearEl, chordDistance, chordRefLength, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            public unsafe double GetDistanceAlongFromChordDistance(double chordDistance)
            {
                double ptToPtTolerance = Base.__TOL__;
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetDistanceAlongFromChordDistance(bcLinearEl, chordDistance, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Internal variants of GetChordDistanceFromParameter that take the tolerance from the
            /// caller instead of Base.__TOL__, with the same pass-through of negative parameters.
            /// </summary>
            internal unsafe double _GetChordDistanceFromParameter(double parameter, double chordRefLength, double ptToPtTolerance)
            {
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetChordDistanceFromParameter(bcLinearEl, parameter, chordRefLength, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            internal unsafe double _GetChordDistanceFromParameter(double parameter, double ptToPtTolerance)
            {
                if (parameter < 0)
                    return parameter;
                else
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetChordDistanceFromParameter(bcLinearEl, parameter, ptToPtTolerance);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            /// <summary>
            /// Converts a distance along the element to its parameter, with no negative guard; the
            /// overload below supplies Base.__TOL__.
            /// </summary>
            internal unsafe double GetParameterFromDistance(double distance, double ptToPtTolerance)
            {
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetParameterFromDistance(bcLinearEl, distance, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            internal unsafe double GetParameterFromDistance(double distance)
            {
                double ptToPtTolerance = Base.__TOL__;
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetParameterFromDistance(bcLinearEl, distance, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Static: it sets a value on the native side rather than on any instance.
            /// </summary>
            public static void SetDefaultCircleChordReferenceLength(double chordRefLength)
            {
                NativeLinearGeometry.SetDefaultCircleChordReferenceLength(chordRefLength);
            }

            /// <summary>
            /// Returns the raw pointer without GC.KeepAlive, so the caller must keep this wrapper
            /// alive and undisposed while using the pointer.
            /// </summary>
            public unsafe IBcLinearEl* GetNativeElement()
            {
                return this.getBcLinearEl();
            }

            /// <summary>
            /// Each read asks native code again; GetLength(double) is the overload that takes an
            /// explicit tolerance.
            /// </summary>
            public unsafe double Length
            {
                get
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetLength(bcLinearEl);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            public unsafe double ParameterDifference
            {
                get
                {
                    var bcLinearEl = getBcLinearEl();
                    var result = NativeLinearGeometry.GetParameterDifference(bcLinearEl);
                    GC.KeepAlive(this);
                    return result;
                }
            }

            /// <summary>
            /// These projection and stroking overloads differ from their targets only in using
            /// Base.__TOL__ as the tolerance.
            /// </summary>
            public LinearPoint ProjectPointOnPerpendicular(DPoint3d point)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnPerpendicular(point, tolerance);
            }

            public LinearPointCollection ProjectPointOnPerpendicularAll(DPoint3d point)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnPerpendicularAll(point, tolerance);
            }

            public LinearPoint ProjectPointOnTangent(DPoint3d point)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnTangent(point, tolerance);
            }

            public LinearPointCollection ProjectPointOnTangentAll(DPoint3d point)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnTangentAll(point, tolerance);
            }

            public LinearPoint ProjectPointOnSkew(DPoint3d point, double skewAngle, double offset)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnSkew(point, skewAngle, offset, tolerance);
            }

            public LinearPointCollection ProjectPointOnSkewAll(DPoint3d point, double skewAngle, double offset)
            {
                double tolerance = Base.__TOL__;
                return this.ProjectPointOnSkewAll(point, skewAngle, offset, tolerance);
            }

            public LinearPointCollection StrokeByChord(double chordTolerance)
            {
                double ptToPtTolerance = Base.__TOL__;
                return StrokeByChord(chordTolerance, ptToPtTolerance);
            }

            public LinearPointCollection StrokeByEndPoints()
            {
                double ptToPtTolerance = Base.__TOL__;
                return StrokeByEndPoints(ptToPtTolerance);
            }

            public LinearPointCollection StrokeByStep(double stepValue, StrokingByStepMethod stepMethod)
            {
                double ptToPtTolerance = Base.__TOL__;
                return StrokeByStep(stepValue, stepMethod, ptToPtTolerance);
            }

            public LinearPointCollection StrokeByDistances(double[] distances)
            {
                double ptToPtTolerance = Base.__TOL__;
                return StrokeByDistances(distances, ptToPtTolerance);
            }

            public LinearPointCollection StrokeByDivisor(int divisorValue)
            {
                double ptToPtTolerance = Base.__TOL__;
                return StrokeByDivisor(divisorValue, ptToPtTolerance);
            }

            /// <summary>
            /// Turns a ray into a finite Line from origin and intersects with that. The Line's
            /// length is twice the largest XY distance from origin to points taken from the
            /// element's range. For example, origin (0,0) with Low (3,4) and High (6,8) gives
            /// distances 5 and 10, so vect is scaled to length 20.
            /// </summary>
            public LinearIntersectionCollection Intersect(DPoint3d origin, DVector3d vect, double ptToPtTolerance)
            {
                DPoint3d[] points = new DPoint3d[4];
                DRange3d range = this.Range;
                points[0] = range.Low;
                // Only X and Y are assigned to points[1] and points[3], leaving Z at zero;
                // DistanceXY ignores Z, so only the XY positions count.
                points[1].X = range.Low.X;
                points[1].Y = range.Low.Y;
                points[2] = range.High;
                points[3].X = range.High.X;
                points[3].Y = range.High.Y;
                double maxDistance = 0.0;
                int i = 0;
                do
                {
                    double distance = points[i].DistanceXY(origin);
                    if (distance > maxDistance)
                    {
                        maxDistance = distance;
                    }
                    i++;
                }
                while (i < 4);
                // Normalising before scaling makes the segment length independent of the length
                // vect was given. If origin coincides with those points, maxDistance stays 0 and
                // the segment has zero length.
                vect.NormalizeInPlace();
                vect.ScaleInPlace(maxDistance * 2.0);
                DPoint3d endPoint = DPoint3d.Add(origin, vect);
                Line otherElement = Line.Create1(origin, endPoint);
                return Intersect(otherElement, ptToPtTolerance);
            }

            public LinearIntersectionCollection Intersect(DPoint3d origin, DVector3d vect)
            {
                double tolerance = Base.__TOL__;
                return Intersect(origin, vect, tolerance);
            }

            public LinearIntersectionCollection Intersect(LinearElement linearElement)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.Intersect(linearElement, ptToPtTolerance);
            }

            public LinearPoint GetPointAtDistanceOffset(double distance, double offset)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.GetPointAtDistanceOffset(distance, offset, ptToPtTolerance);
            }

            public LinearElement GetOffsetElement(double offset)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.GetOffsetElement(offset, ptToPtTolerance);
            }

            /// <summary>
            /// First cuts the part between beginDistance and endDistance, then varies the offset
            /// from beginOffset to endOffset along that part only. If the cut returns null, null is
            /// returned without offsetting.
            /// </summary>
            public LinearElement GetVariableOffsetElement(double beginOffset, double endOffset, double beginDistance, double endDistance)
            {
                var linearEl = this.GetPartialByDistances(beginDistance, endDistance);
                if (linearEl != null)
                {
                    double ptToPtTolerance = Base.__TOL__;
                    return linearEl.GetVariableOffsetElement(beginOffset, endOffset, ptToPtTolerance);
                }

                return null;
            }

            public LinearElement GetVariableOffsetElement(double beginOffset, double endOffset)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.GetVariableOffsetElement(beginOffset, endOffset, ptToPtTolerance);
            }

            /// <summary>
            /// These extend and trim overloads only supply Base.__TOL__ and forward to the
            /// overloads that take a tolerance.
            /// </summary>
            public LinearElement ExtendOrTrimBegin(double extTrimLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.ExtendOrTrimBegin(extTrimLength, ptToPtTolerance);
            }

            public LinearElement ExtendOrTrimEnd(double extTrimLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.ExtendOrTrimEnd(extTrimLength, ptToPtTolerance);
            }

            public LinearElement ExtendBeginByLineOrTrim(double extTrimLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                return ExtendBeginByLineOrTrim(extTrimLength, ptToPtTolerance);
            }

            public LinearElement ExtendEndByLineOrTrim(double extTrimLength)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.ExtendEndByLineOrTrim(extTrimLength, ptToPtTolerance);
            }

            public LinearElement ExtendOrTrimBeginByPoint(DPoint3d extPoint)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.ExtendOrTrimBeginByPoint(extPoint, ptToPtTolerance);
            }

            public LinearElement ExtendOrTrimEndByPoint(DPoint3d extPoint)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.ExtendOrTrimEndByPoint(extPoint, ptToPtTolerance);
            }

            /// <summary>
            /// With allowSwapDistances true, a reversed pair is put in order, so (50, 10) cuts from
            /// 10 to 50. With it false the distances are passed as given.
            /// </summary>
            public LinearElement GetPartialByDistances(double startDistance, double endDistance,
                bool allowSwapDistances)
            {
                if (allowSwapDistances && startDistance > endDistance)
                {
                    double ptToPtTolerance2 = Base.__TOL__;
                    return this.GetPartialByDistances(endDistance, startDistance, ptToPtTolerance2);
                }

                double ptToPtTolerance = Base.__TOL__;
                return this.GetPartialByDistances(startDistance, endDistance, ptToPtTolerance);
            }

            public LinearElement GetPartialByDistances(double startDistance, double endDistance)
            {
                double ptToPtTolerance = Base.__TOL__;
                return this.GetPartialByDistances(startDistance, endDistance, ptToPtTolerance);
            }

            /// <summary>
            /// Requires the exact same runtime type, not merely a shared base, before comparing the
            /// native elements within tolerance. Throws if either wrapper has no native element.
            /// </summary>
            public unsafe bool Equals(object obj, double tolerance)
            {
                bool result;
                if (this.GetType() != obj.GetType())
                {
                    result = false;
                }
                else
                {
                    LinearElement otherEl = obj as LinearElement;
                    if (otherEl == null)
                    {
                        result = false;
                    }
                    else
                    {
                        IBcLinearEl* thisNative = this.getBcLinearEl();
                        if (thisNative == null)
                        {
                            throw new Exception("No native element reference.");
                        }

                        IBcLinearEl* otherNative = otherEl.getBcLinearEl();
                        if (otherNative == null)
                        {
                            throw new Exception("No native element reference.");
                        }

                        result = NativeLinearGeometry.IsEqual(thisNative, otherNative, tolerance);
                    }
                }

                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Unlike the tolerance overload, there is no exact-type check: any two LinearElement
            /// instances are compared natively with the default comparison. A missing native
            /// element on either side throws.
            /// </summary>
            public override unsafe bool Equals(object otherObject)
            {
                LinearElement otherEl = otherObject as LinearElement;
                bool result;
                if (otherEl == null)
                {
                    result = false;
                }
                else
                {
                    IBcLinearEl* thisNative = this.getBcLinearEl();
                    if (thisNative == null)
                    {
                        throw new Exception("No native element reference.");
                    }

                    IBcLinearEl* otherNative = otherEl.getBcLinearEl();
                    if (otherNative == null)
                    {
                        throw new Exception("No native element reference.");
                    }

                    result = NativeLinearGeometry.IsEqual(thisNative, otherNative);
                }

                GC.KeepAlive(this);
                return result;
            }

            public unsafe double GetLength(double ptToPtTolerance)
            {
                var bcLinearEl = getBcLinearEl();
                var result = NativeLinearGeometry.GetLength(bcLinearEl, ptToPtTolerance);
                GC.KeepAlive(this);
                return result;
            }

            /// <summary>
            /// Delegates to the virtual _IsClosed, so the base class reports false unless a
            /// subclass overrides it.
            /// </summary>
            public bool IsClosed
            {
                get
                {
                    return this._IsClosed();
                }
            }

            /// <summary>
            /// Starts an empty result list and lets CollectAllLoops fill it from areas, passing
            /// null as its third argument; the filled list is returned.
            /// </summary>
            public static List<List<DPoint3d>> CollectOuterLoops(List<List<DPoint3d>> areas)
            {
                List<List<DPoint3d>> result = new List<List<DPoint3d>>();
                CollectAllLoops(areas, result, null);
                return result;
            }

            /// <summary>
            /// An element of exactly zero length gives a one-point collection holding its start
            /// point. Any other length is stroked at its end points with the given tolerance.
            /// </summary>
            public LinearPointCollection GetLinearPointCollectionFromLineString(double tolerance)
            {
                LinearPointCollection result;
                if (0.0 == this.Length)
                {
                    DPoint3d[] wrappee = new DPoint3d[1];
                    wrappee[0] = this.StartPoint.Coordinates;
                    result = new LinearPointCollection(wrappee, this);
                }

                else
                {
                    result = StrokeByEndPoints(tolerance);
                }

                return result;
            }

            public bool IsOwned = false;

            /// <summary>
            /// Chooses how points are taken from the element according to pointSelection. Option
            /// values not handled below return null.
            /// </summary>
            public virtual LinearPointCollection GetLinearPointCollectionBySelection(PointSelectionOption pointSelection, double linearStroking, double curveStroking, double centroidStroking, double duplicatedPointsTolerance)
            {
                switch (pointSelection)
                {
                    case PointSelectionOption.All:
                        {
                            // A step of zero or less is replaced by 1e6, so stroking by increment
                            // still runs. With curveStroking above zero, the stepped points are
                            // then refined by StrokeByChord.
                            if (linearStroking <= 0.0)
                            {
                                linearStroking = 1e6;
                            }

                            double tolerance = Base.__TOL__;
                            var collectionOfLinearPoints = StrokeByStep(linearStroking, StrokingByStepMethod.Increment,
                                tolerance);
                            return curveStroking > 0.0 ? StrokeByChord(curveStroking, collectionOfLinearPoints) : collectionOfLinearPoints;
                        }

                    case PointSelectionOption.Vertices:
                        {
                            double tolerance = Base.__TOL__;
                            return this.StrokeByEndPoints(tolerance);
                        }

                    case PointSelectionOption.Ends:
                        {
                            // Strokes only at distance 0 and at the full length, which gives the
                            // first and last point of the element.
                            double[] distArray = new double[]
                            {
                                0.0,
                                this.Length,
                            };
                            double tolerance = Base.__TOL__;
                            return this.StrokeByDistances(distArray, tolerance);
                        }

                    case PointSelectionOption.Centroid:
                        {
                            DPoint3d[] wrappee = new DPoint3d[1];
                            DPoint3d centroid = this.GetCentroid(centroidStroking);
                            wrappee[0] = centroid;
                            // A centroid with X and Y both exactly zero is replaced by the point
                            // at half the length with zero offset; for a length of 120 that is
                            // distance 60.
                            if (wrappee[0].X == 0.0 && wrappee[0].Y == 0.0)
                            {
                                double dist = this.Length * 0.5;
                                var tolerance = Base.__TOL__;
                                DPoint3d coordinates = this.GetPointAtDistanceOffset(dist, 0.0, tolerance).Coordinates;
                                wrappee[0] = coordinates;
                            }

                            return new LinearPointCollection(wrappee, this);
                        }

                    default:
                        return null;
                }
            }
            /// <summary>
            /// With disposing true the call comes from Dispose() and runs ReleaseOnDispose; with
            /// false it runs ReleaseOnFinalize. The attribute lets catch blocks in this method
            /// handle corrupted-state exceptions.
            /// </summary>
            [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
            protected unsafe virtual void Dispose(bool disposing)
            {
                if (disposing)
                {
                    ReleaseOnDispose();
                }
                else
                {
                    ReleaseOnFinalize();
                }
            }

            public void Dispose()
            {
                this.Dispose(true);
                // Suppresses finalization because the release has already run through the
                // disposing path.
                GC.SuppressFinalize(this);
            }


        }
    }
