/*
 * Extends StationEquation with a length and a PI position, storing the point as three separate
 * coordinates that can each be read or set. The public constructor takes the length from its delta
 * argument and copies the PI point's coordinates. Create gives an instance with length zero and
 * the coordinates left at their default of zero.
 */
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    public sealed class InternalStationEquation : StationEquation
        {
        private double m_length;
        private double m_piX;
        private double m_piY;
        private double m_piZ;

        private InternalStationEquation ()
            {
            m_length = 0;
            }

        internal static InternalStationEquation Create ()
            {
            return new InternalStationEquation ();
            }

        /// <summary>
        /// Creates an internal station equation with a given station entity, distance along offset mapping, and equivalent station.
        /// </summary>
        public InternalStationEquation (StationingEntity stationEntity, DistanceAlongEntry distanceAlong, double equivalentStation, string name, DPoint3d piPosition, double delta) :
            base (stationEntity, distanceAlong, equivalentStation, name)
            {
            m_length = delta;
            m_piX = piPosition.X;
            m_piY = piPosition.Y;
            m_piZ = piPosition.Z;
            }

        public double Length
            {
            get
                {
                return m_length;
                }
            set
                {
                m_length = value;
                }
            }

        /// <summary>
        /// The three coordinate properties are independent: setting one leaves the others
        /// unchanged, and PIPosition has no setter for the point as a whole.
        /// </summary>
        public double PIPositionX
            {
            get
                {
                return m_piX;
                }
            set
                {
                m_piX = value;
                }
            }

        public double PIPositionY
            {
            get
                {
                return m_piY;
                }
            set
                {
                m_piY = value;
                }
            }

        public double PIPositionZ
            {
            get
                {
                return m_piZ;
                }
            set
                {
                m_piZ = value;
                }
            }

        /// <summary>
        /// Builds a new point from the three stored coordinates on each read, so changing a
        /// returned point does not alter this equation; set PIPositionX, PIPositionY or PIPositionZ
        /// instead.
        /// </summary>
        public DPoint3d PIPosition
            {
            get
                {
                return new DPoint3d (m_piX, m_piY, m_piZ);
                }
            }
        }
    }
