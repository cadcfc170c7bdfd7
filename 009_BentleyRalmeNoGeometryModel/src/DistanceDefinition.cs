/*
 * Holds how the two ends of a span along a base line are defined. Each end pairs a
 * DistanceDefinitionMethod with a DistanceAlongEntry, and the end can instead carry a
 * DistanceEntry length. The constructors and setters write these fields directly. The getters
 * return them, except that EndDistance and EndLength both give null while the end method is
 * Calculated. StartDistance is never masked this way, so callers should check the method before
 * trusting a value.
 */
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class defining the distances on the base line
    /// </summary>
    public class DistanceDefinition
    {
        /// <summary>
        /// The method fields tell which of the entries below holds meaning. With the internal
        /// default constructor, or a null distance in the two-entry constructor, they keep the
        /// enum's default value.
        /// </summary>
        private DistanceDefinitionMethod m_endDistanceMethod;
        private DistanceDefinitionMethod m_startDistanceMethod;
        private DistanceAlongEntry m_startDistance;
        private DistanceAlongEntry m_endDistance;
        /// <summary>
        /// Written only by SetDistanceByEndLength. EndLength returns it whenever the end method is
        /// not Calculated.
        /// </summary>
        private DistanceEntry m_length;
        /// <summary>
        /// Default constructor
        /// </summary>
        internal DistanceDefinition()
        {

        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        public DistanceDefinition(DistanceAlongEntry startDistance, DistanceAlongEntry endDistance)
        {
            m_startDistance = startDistance;
            m_endDistance = endDistance;

            // A null distance leaves that end's method untouched rather than setting it to
            // GivenDistance.
            if (m_startDistance != null)
            {
                m_startDistanceMethod = DistanceDefinitionMethod.GivenDistance;
            }

            if (m_endDistance != null)
            {
                m_endDistanceMethod = DistanceDefinitionMethod.GivenDistance;
            }

        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="startMethod"></param>
        /// <param name="startDistance"></param>
        /// <param name="endMethod"></param>
        /// <param name="endDistance"></param>
        public DistanceDefinition(DistanceDefinitionMethod startMethod, DistanceAlongEntry startDistance, DistanceDefinitionMethod endMethod, DistanceAlongEntry endDistance)
        {
            // A Calculated end drops the passed distance, so the getters return null for it. This
            // filtering happens only at construction, not in the setters.
            if (startMethod != DistanceDefinitionMethod.Calculated)
            {
                m_startDistance = startDistance;
            }
            if (endMethod != DistanceDefinitionMethod.Calculated)
            {
                m_endDistance = endDistance;
            }
            m_startDistanceMethod = startMethod;
            m_endDistanceMethod = endMethod;

        }

        /// <summary>
        /// Gets startdistance
        /// </summary>
        public DistanceAlongEntry StartDistance
        {
            get
            {
                return m_startDistance;
            }
        }

        /// <summary>
        /// Gets enddistance
        /// </summary>
        public DistanceAlongEntry EndDistance
        {
            get
            {
                // Hides any stored end distance while the end is Calculated.
                if (m_endDistanceMethod != DistanceDefinitionMethod.Calculated)
                {
                    return m_endDistance;
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Gets endlength
        /// </summary>
        public DistanceEntry EndLength
        {
            get
            {
                // Uses the same Calculated check as EndDistance. With GivenLength both getters can
                // be non-null, so the method decides which value applies.
                if (m_endDistanceMethod != DistanceDefinitionMethod.Calculated)
                {
                    return m_length;
                }
                else
                {
                    return null;
                }
            }
        }
        /// <summary>
        /// Gets startdistancemethod
        /// </summary>
        public DistanceDefinitionMethod StartDistanceMethod
        {
            get
            {
                return m_startDistanceMethod;
            }
        }
        /// <summary>
        /// Gets enddistancemethod
        /// </summary>
        public DistanceDefinitionMethod EndDistanceMethod
        {
            get
            {
                return m_endDistanceMethod;
            }
        }

        /// <summary>
        /// Set distance by start distance
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="startDistanceMethod"></param>
        public void SetDistanceByStartDistance(DistanceAlongEntry startDistance, DistanceDefinitionMethod startDistanceMethod)
        {
            // Stores both arguments as given, including a distance paired with Calculated.
            // StartDistance would then return that distance.
            m_startDistance = startDistance;
            m_startDistanceMethod = startDistanceMethod;
        }

        /// <summary>
        /// Set distance by end distance
        /// </summary>
        /// <param name="endDistance"></param>
        /// <param name="endDistanceMethod"></param>
        public void SetDistanceByEndDistance(DistanceAlongEntry endDistance, DistanceDefinitionMethod endDistanceMethod)
        {
            m_endDistance = endDistance;
            m_endDistanceMethod = endDistanceMethod;
        }

        /// <summary>
        /// Set distance by length
        /// </summary>
        /// <param name="endLength"></param>
        public void SetDistanceByEndLength(DistanceEntry endLength)
        {
            // Switches the end to GivenLength but keeps m_endDistance. EndDistance keeps returning
            // that earlier distance, because the method is no longer Calculated.
            m_length = endLength;
            m_endDistanceMethod = DistanceDefinitionMethod.GivenLength;
        }
    }
}
