// The other halves of the cant calculator, its points and enumerators, the complex component info, the linear element
// collection and the B-spline: construction over native objects, references dropped on dispose, and the members the
// given halves call. The work is native, reached through NativeLinearGeometry and Module1.
using System;
using System.Collections.Generic;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
    public partial class CantCalculator
    {
        /// <summary>A cant of the given points, rails the given distance apart, rotated about the given rail or the center.</summary>
        private unsafe CantCalculator(IEnumerable<ICantPoint> points, double centerToCenter, RotateAbout rotateAbout)
            : this(NativeLinearGeometry.CreateCant(centerToCenter, (int)rotateAbout))
        {
            foreach (var point in points)
                NativeLinearGeometry.AddCantPoint(m_native, point.Station, point.Cant, (int)point.Transition,
                    (int)point.Curvature, point.Adverse, point.Scissors);
            GC.KeepAlive(this);
        }

        ~CantCalculator()
        {
            Dispose(false);
        }

        /// <summary>The points of the cant, in station order.</summary>
        public unsafe IEnumerable<ICantPoint> CantPoints
        {
            get
            {
                NativeLinearGeometry.AddRef(m_native);
                GC.KeepAlive(this);
                return new PointEnumerable(m_native);
            }
        }

        private void _disposeManagedResources()
        {
            _releaseNativeRef();
        }

        private partial class PointEnumerator
        {
            ~PointEnumerator()
            {
                Dispose(false);
            }

            private unsafe ICantPoint _getCurrent()
            {
                if (m_curr == null)
                    throw new InvalidOperationException("The enumerator is either before the first element or after the last element");
                NativeLinearGeometry.AddRef(m_native);
                GC.KeepAlive(this);
                return new CantPoint(m_native, m_curr);
            }

            private void _disposeManagedResources()
            {
                _releaseNativeRef();
            }
        }

        private partial class PointEnumerable
        {
            ~PointEnumerable()
            {
                Dispose(false);
            }

            private unsafe IEnumerator<ICantPoint> _getEnumerator()
            {
                NativeLinearGeometry.AddRef(m_native);
                GC.KeepAlive(this);
                return new PointEnumerator(m_native);
            }

            private void _disposeManagedResources()
            {
                _releaseNativeRef();
            }
        }

        private partial class CantPoint
        {
            ~CantPoint()
            {
                Dispose(false);
            }

            private void _disposeManagedResources()
            {
                _releaseNativeRef();
            }
        }
    }

    public partial class ComplexComponentInfo
    {
        ~ComplexComponentInfo()
        {
            Dispose(false);
        }

        private void _disposeManagedResources()
        {
            _releaseNativeRef();
        }

        private unsafe void _releaseNativeRef()
        {
            IBcLinearEl* native = m_native;
            if (native != null && m_marshaller != null)
                Module1._removeRef(m_marshaller, native);
            m_native = null;
            GC.KeepAlive(this);
        }
    }

    public partial class LinearElementCollection
    {
        /// <summary>An empty collection.</summary>
        public unsafe LinearElementCollection() : this(NativeLinearGeometry.CreateCollection())
        {
        }

        /// <summary>A new collection of the members with the ones whose ends meet within the tolerance joined.</summary>
        public unsafe LinearElementCollection CreateJoinCoincidentCol(double tolerance)
        {
            var joined = NativeLinearGeometry.CreateJoinCoincidentCollection(m_unmanaged, tolerance);
            GC.KeepAlive(this);
            return joined == null ? null : new LinearElementCollection(joined);
        }

        ~LinearElementCollection()
        {
            Dispose(false);
        }

        /// <summary>The member at the given index: its element, its index before sorting, its direction and whether it fills a gap.</summary>
        public unsafe LinearElementCollectionMember Item(int index)
        {
            var element = NativeLinearGeometry.GetCollectionMember(m_unmanaged, index, out int originalIndex, out bool isReversed, out bool isGap);
            GC.KeepAlive(this);
            return new LinearElementCollectionMember(LinearElement.CreateManagedGeometry(element), originalIndex, isReversed, isGap);
        }

        private unsafe void ReleaseNative()
        {
            BCLINEARELCOLLECTION* collection = m_unmanaged;
            m_unmanaged = null;
            if (collection != null)
                NativeLinearGeometry.ReleaseCollection(collection);
        }
    }

    public partial class CircularArc
    {
        /// <summary>True if the arc's radius is defined by the chord of a degree of curve rather than by its arc.</summary>
        public unsafe bool IsChordDefined
        {
            get
            {
                var chordDefined = NativeLinearGeometry.IsChordDefined(GetUnmanaged());
                GC.KeepAlive(this);
                return chordDefined;
            }
            set
            {
                NativeLinearGeometry.SetChordDefined(GetUnmanaged(), value);
                GC.KeepAlive(this);
            }
        }
    }

    public partial class BSplinePoleCollection
    {
        /// <summary>The poles of the B-spline, with their weights.</summary>
        internal unsafe BSplinePoleCollection(IBcLinearBSpline* spline)
        {
            int count = NativeLinearGeometry.GetBSplinePoleCount(spline);
            for (int i = 0; i < count; i++)
            {
                var coordinates = NativeLinearGeometry.GetBSplinePole(spline, i, out double weight);
                InnerList.Add(new Pole(coordinates, weight));
            }
        }
    }

    public partial class BSpline
    {
        private unsafe BSpline(DPoint3d[] points, DVector3d[] tangents, bool closedCurve, bool colinearTangents, bool chordLenTangents, bool naturalTangents)
            : base((IBcLinearEl*)Create(points, tangents, null, closedCurve, colinearTangents, chordLenTangents, naturalTangents))
        {
        }

        private unsafe BSpline(DPoint3d[] points, DVector3d[] tangents, double[] endsRadius, bool closedCurve)
            : base((IBcLinearEl*)Create(points, tangents, endsRadius, closedCurve, false, false, false))
        {
        }

        internal unsafe BSpline(IBcLinearBSpline* spline) : base((IBcLinearEl*)spline)
        {
        }

        private static unsafe IBcLinearBSpline* Create(DPoint3d[] points, DVector3d[] tangents, double[] endsRadius,
            bool closedCurve, bool colinearTangents, bool chordLenTangents, bool naturalTangents)
        {
            fixed (DPoint3d* pointsP = points)
            fixed (DVector3d* tangentsP = tangents)
            fixed (double* endsRadiusP = endsRadius)
                return NativeLinearGeometry.CreateBSpline(pointsP, points.Length, tangentsP, tangents == null ? 0 : tangents.Length,
                    endsRadiusP, closedCurve, colinearTangents, chordLenTangents, naturalTangents);
        }
    }
}
