// The other half of LinearIntersection and LinearIntersectionCollection: construction over the native intersection
// list (each wrapper holds a reference of its own and drops it on release) and the intersection's points on either
// element, read natively.
using System;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry
{
    public unsafe partial class LinearIntersection
    {
        internal LinearIntersection(IBcLinearElInters2d* intersections, LinearElement element1, LinearElement element2, int index)
        {
            m_Intersection = intersections;
            m_Element1 = element1;
            m_Element2 = element2;
            m_index = index;
            if (intersections != null)
                NativeLinearGeometry.AddRef(intersections);
        }

        ~LinearIntersection()
        {
            Dispose(false);
        }

        /// <summary>The intersection point on the first element.</summary>
        public LinearPoint PointOn1
        {
            get { return GetPoint(true, m_Element1); }
        }

        /// <summary>The intersection point on the second element.</summary>
        public LinearPoint PointOn2
        {
            get { return GetPoint(false, m_Element2); }
        }

        private LinearPoint GetPoint(bool onFirstElement, LinearElement element)
        {
            var points = NativeLinearGeometry.GetIntersectionPoint(m_Intersection, m_index, onFirstElement);
            GC.KeepAlive(this);
            if (points == null)
                return null;
            using (var collection = new LinearPointCollection(points, element))
                return collection.Count > 0 ? collection.Item(0) : null;
        }

        private void ReleaseNative()
        {
            IBcLinearElInters2d* intersections = m_Intersection;
            m_Intersection = null;
            if (intersections != null)
                NativeLinearGeometry.Release(intersections);
        }
    }

    public unsafe partial class LinearIntersectionCollection
    {
        internal LinearIntersectionCollection(IBcLinearElInters2d* intersections, LinearElement element1, LinearElement element2)
        {
            m_linearElInters2d = intersections;
            m_Element1 = element1;
            m_Element2 = element2;
        }

        ~LinearIntersectionCollection()
        {
            Dispose(false);
        }

        private void ReleaseNative()
        {
            IBcLinearElInters2d* intersections = m_linearElInters2d;
            m_linearElInters2d = null;
            if (intersections != null)
                NativeLinearGeometry.Release(intersections);
        }
    }
}
