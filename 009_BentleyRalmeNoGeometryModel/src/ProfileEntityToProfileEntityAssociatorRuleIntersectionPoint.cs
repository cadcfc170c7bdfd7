/*
 * Holds one intersection record of five values: a station, a skew angle, an elevation, a 3D point
 * and a tangent vector. ProfileEntityToProfileEntityAssociatorRule keeps instances of it in a
 * list, through AddIntersectionPoint and GetIntersectionPoint. All constructors and setters are
 * internal, so only code in the same assembly can create or change a record. The properties simply
 * return their fields.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.GeometryNET;

    public class ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint
    {
        private double m_station;
        private double m_skewAngle;
        private double m_elevation;
        private DPoint3d m_intersectionPoint;
        private DVector3d m_tangentVector;

        /// <summary>
        /// Leaves every field at its default: the three doubles are 0.0 and the point and vector
        /// are left to be filled through the internal setters.
        /// </summary>
        internal ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint()
        {
        }

        /// <summary>
        /// Sets four fields and leaves m_elevation at 0.0; the five-argument overload is the one
        /// that also takes an elevation.
        /// </summary>
        internal ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint(double station, double skewAngle, DPoint3d intersectionPoint, DVector3d tangentVector)
        {
            m_station = station;
            m_skewAngle = skewAngle;
            m_intersectionPoint = intersectionPoint;
            m_tangentVector = tangentVector;
        }

        /// <summary>
        /// Chains to the four-argument constructor for the shared fields and then sets only the
        /// elevation.
        /// </summary>
        internal ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint(double station, double skewAngle, double elevation, DPoint3d intersectionPoint, DVector3d tangentVector) : this(station, skewAngle, intersectionPoint, tangentVector)
        {
            m_elevation = elevation;
        }

        public double Station
        {
            get
            {
                return m_station;
            }

            internal set
            {
                m_station = value;
            }
        }

        public double SkewAngle
        {
            get
            {
                return m_skewAngle;
            }

            internal set
            {
                m_skewAngle = value;
            }
        }

        public double Elevation
        {
            get
            {
                return m_elevation;
            }

            internal set
            {
                m_elevation = value;
            }
        }

        public DPoint3d IntersectionPoint
        {
            get
            {
                return m_intersectionPoint;
            }

            internal set
            {
                m_intersectionPoint = value;
            }
        }

        public DVector3d TangentVector
        {
            get
            {
                return m_tangentVector;
            }

            internal set
            {
                m_tangentVector = value;
            }
        }
    }
}
