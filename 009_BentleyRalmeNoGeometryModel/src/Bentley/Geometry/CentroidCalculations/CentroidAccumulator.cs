using Bentley.GeometryNET;

namespace Bentley.Geometry.CentroidCalculations
{
    /// <summary>
    /// A CentroidAccumulator collects weighted sums of data needed for
    /// centroid calculations.
    /// </summary>
    internal class CentroidAccumulator
    {
        DPoint3d m_refPoint;
        /// <summary>
        /// One moment sum per axis of the area vector, each weighted by that axis component.
        /// </summary>
        DVector3d[] m_momentSum;
        DVector3d m_areaSum;
        bool m_refPointDefined;

        /// <summary>
        /// Constructor. Set all sums to zero.
        /// </summary>
        public CentroidAccumulator()
        {
            m_momentSum = new DVector3d[3];
            Clear();
        }

        /// <summary>
        /// Set the reference origin for the intended sums of projected moments.
        /// </summary>
        /// <param name="refPoint"></param>
        public void SetRefPoint(ref DPoint3d refPoint)
        {
            m_refPoint = refPoint;
            m_refPointDefined = true;
        }

        // Set the reference origin for the intended sums of projected moments.
        // If there is not a reference origin yet, set it to a specified point.
        // Otherwise, leave its existing value in place.
        /// <summary>
        /// Set the reference origin for the intended sums of projected moments,
        /// but only if one not already defined.
        /// </summary>
        /// <param name="refPoint"></param>
        public void ProposeRefPoint (ref DPoint3d refPoint)
        {
            if (!m_refPointDefined)
            {
                SetRefPoint(ref refPoint);
            }
        }

        /// <summary>
        /// Clear the state of the accumulator.
        /// </summary>
        public void Clear()
        {
            m_areaSum = DVector3d.Zero;
            m_momentSum[0] = DVector3d.Zero;
            m_momentSum[1] = DVector3d.Zero;
            m_momentSum[2] = DVector3d.Zero;
            m_refPointDefined = false;
            m_refPoint = DPoint3d.Zero;
        }

        /// <summary>
        /// Return the accumulated area.
        /// </summary>
        /// <returns></returns>
        public double GetArea()
        {
            // Signed area vectors are summed first, so opposite orientations cancel before the
            // magnitude is taken.
            return m_areaSum.Magnitude;
        }

        /// <summary>
        /// Return the centroid as projected on the specified principal Cartesian plane (YZ, ZX or XY based on 
        /// whether specified principal view is 0, 1 or 2).
        /// </summary>
        /// <param name="viewSelect"></param>
        /// <param name="centroid"></param>
        /// <param name="projectedArea"></param>
        /// <returns></returns>
        public bool GetProjectedCentroid(int viewSelect, out DPoint3d centroid, out double projectedArea)
        {
            // Wraps any integer index into 0..2.
            viewSelect = GeometryNET.Geometry.Cyclic3dAxis(viewSelect);

            double c_T_n = m_areaSum.GetComponent(viewSelect);
            DVector3d m_T = m_momentSum[viewSelect];
            double x = m_T.X;
            double y = m_T.Y;
            double z = m_T.Z;

            // Fails when the projected area is zero; centroid then falls back to the reference
            // point.
            if (GeometryNET.Geometry.SafeDivideInPlace(ref x, ref y, ref z, c_T_n))
            {
                DVector3d centroidVector = new DVector3d(x, y, z);
                centroid = DPoint3d.Add(m_refPoint, centroidVector);
                // The area reported is the component along the chosen view axis.
                projectedArea = c_T_n;
                return true;
            }
            else
            {
                centroid = m_refPoint;
                projectedArea = c_T_n;
                return false;
            }
        }

        /// <summary>
        /// Accumulate a "concentrated" area in the form of a vector whose direction is its perpendicular, and whose magnitude is its area
        /// and an absolute location for its centroid. 
        /// </summary>
        /// <param name="centroidVector"></param>
        /// <param name="areaVector"></param>
        public void AccumulateConcentratedArea(ref DVector3d centroidVector, ref DVector3d areaVector)
        {
            m_areaSum += areaVector;
            m_momentSum[0] += centroidVector * areaVector.X;
            m_momentSum[1] += centroidVector * areaVector.Y;
            m_momentSum[2] += centroidVector * areaVector.Z;
        }

        /// <summary>
        /// Accumulate a "concentrated" area in the form of a vector whose direction is its perpendicular, and whose magnitude is its area,
        /// and an absolute location for its centroid. 
        /// </summary>
        /// <param name="centroidPoint"></param>
        /// <param name="areaVector"></param>
        public void AccumulateConcentratedArea(ref DPoint3d centroidPoint, ref DVector3d areaVector)
        {
            ProposeRefPoint(ref centroidPoint);
            // Moments are taken relative to the first point ever proposed, which keeps the sums
            // small for coordinates far from the origin.
            DVector3d centroidVector = new DVector3d(m_refPoint, centroidPoint);
            AccumulateConcentratedArea(ref centroidVector, ref areaVector);
        }

        /// <summary>
        /// Accumulate area as centroid/areaVector pair, computed from a linear segment.
        /// </summary>
        /// <param name="startPoint"></param>
        /// <param name="endPoint"></param>
        public void AccumulateSweptArea(DPoint3d startPoint, DPoint3d endPoint)
        {
            this.ProposeRefPoint(ref startPoint);
            DVector3d vectorU = new DVector3d (m_refPoint, startPoint);
            DVector3d vectorV = new DVector3d (m_refPoint, endPoint);
            DVector3d centroidVector;
            // Half the cross product is the signed triangle area from the reference point; for
            // example (1,0,0) and (0,1,0) give (0,0,0.5).
            DVector3d crossU = vectorU.CrossProduct(vectorV);
            crossU.ScaleInPlace(0.5);
            double fraction = 1.0 / 3.0;
            // Triangle centroid is (ref+U+V)/3, and the reference point contributes zero to it.
            centroidVector = vectorU * fraction + vectorV * fraction;
            AccumulateConcentratedArea(ref centroidVector, ref crossU);
        }

        /// <summary>
        /// Accumulate area as centroid/areaVector pair, computed from a DSegment3d.
        /// </summary>
        /// <param name="segment"></param>
        public void AccumulateSweptArea (ref DSegment3d segment)
        {
            AccumulateSweptArea(segment.StartPoint, segment.EndPoint);
        }

        /// <summary>
        /// Accumulate area as centroid/areaVector pair, computed from an elliptic arc.
        /// </summary>
        /// <param name="ellipticArc"></param>
        public void AccumulateSweptArea (ref DEllipse3d ellipticArc)
        {
            DPoint3d startPoint = ellipticArc.PointAtFraction(0.0);
            DPoint3d centerPoint = ellipticArc.Center;
            DPoint3d endPoint = ellipticArc.PointAtFraction(1.0);
            DVector3d vector0 = ellipticArc.Vector0;
            DVector3d vector90 = ellipticArc.Vector90;

            this.ProposeRefPoint(ref startPoint);
            
            // Use the fisheye formula to compute the centroid of the sector.
            Angle halfSweep = 0.5 * ellipticArc.SweepAngle;
            Angle halfAngle = ellipticArc.AngleAtFraction(0.5);
            // For a half sweep h, the centroid sits at 2 sin h/(3h) of the radius; for a half
            // circle, h is pi/2 and the factor is about 0.424.
            double fisheyeFactor = 2.0 * halfSweep.Sin / (3.0 * halfSweep.Radians);
            double x = fisheyeFactor * halfAngle.Cos;
            double y = fisheyeFactor * halfAngle.Sin;
            DPoint3d centroidPoint = centerPoint + (vector0 * x) + (vector90 * y);
            DVector3d crossUV = vector0.CrossProduct(vector90);
            // Sector area is half the sweep times the area of the Vector0/Vector90 parallelogram,
            // for example pi/2 for a half disk of radius 1.
            crossUV.ScaleInPlace(ellipticArc.SweepAngle.Radians * 0.5);
            AccumulateConcentratedArea (ref centroidPoint, ref crossUV);
            // The two chords to and from the center close the sector with the contour that the ref
            // point fans from.
            AccumulateSweptArea(startPoint, centerPoint);
            AccumulateSweptArea(centerPoint, endPoint);
        }
    }
}
