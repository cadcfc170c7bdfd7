using System;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// An helper class used to wrap the concept of construction method used to a target geometric rules.
    /// </summary>
    public class ConstructionConstraint
        {
        private ConstructionConstraintMethod m_method;

        private LinearEntity2d m_refElement;

        private LinearEntity3d m_refElement3d;

        private PointEntity2d m_pointElement;

        private double m_constraintValue;

        /// <summary>
        /// Create a default point constraint
        /// </summary>
        public ConstructionConstraint()
            : this(ConstructionConstraintMethod.Point)
            {
            }

        /// <summary>
        /// Constructor for point constraint
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Point</para></param>
        public ConstructionConstraint(ConstructionConstraintMethod method)
            {
            m_method = method;
            }

        /// <summary>
        /// Constructor for length constraint
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Available</para></param>
        /// <param name="cstrValue">length of the constraint</param>
        public ConstructionConstraint(ConstructionConstraintMethod method, double cstrValue)
            {
            m_method = method;
            // The value is only meaningful for length-style methods; other constructors leave it
            // at 0.
            m_constraintValue = cstrValue;
            } 

        /// <summary>
        /// Constructor for crossing constraint
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Intersection</para></param>
        /// <param name="refElement">the reference element to intersect</param>
        public ConstructionConstraint(ConstructionConstraintMethod method, LinearEntity2d refElement, PointEntity2d refPoint)
            {
            m_method = method;
            m_refElement = refElement;
            m_pointElement = refPoint;
            }

		/// <summary>
        /// Constructor for crossing constraint
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Intersection</para></param>
        /// <param name="refElement">the reference element to intersect</param>
        public ConstructionConstraint(ConstructionConstraintMethod method, LinearEntity2d refElement)
            {
            m_method = method;
            m_refElement = refElement;
            }

        /// <summary>
        /// Constructor for crossing constraint 3D
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Intersection</para></param>
        /// <param name="refElement">the reference element to intersect</param>
        public ConstructionConstraint(ConstructionConstraintMethod method, LinearEntity3d refElement, PointEntity2d refPoint)
            {
            m_method = method;
            m_refElement3d = refElement;
            m_pointElement = refPoint;
            }

		/// <summary>
        /// Constructor for crossing constraint 3D
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.Intersection</para></param>
        /// <param name="refElement">the reference element to intersect</param>
        public ConstructionConstraint(ConstructionConstraintMethod method, LinearEntity3d refElement)
            {
            m_method = method;
            m_refElement3d = refElement;
            }

		/// <summary>
        /// Constructor for position constraint
        /// </summary>
        /// <param name="method">One of :
        /// <para>-ConstructionMethod.North</para>
        /// <para>-ConstructionMethod.South</para>
        /// <para>-ConstructionMethod.East</para>
        /// <para>-ConstructionMethod.West</para>
        /// <para>-ConstructionMethod.NorthWest</para>
        /// <para>-ConstructionMethod.NorthEast</para>
        /// <para>-ConstructionMethod.SouthWest</para>
        /// <para>-ConstructionMethod.SouthEast</para></param>
        public ConstructionConstraint(ConstructionConstraintMethod method, PointEntity2d refPoint)
            {
            m_method = method;
            m_pointElement = refPoint;
            }
        #region Public Properties

        /// <summary>
        /// Gets the construction method of this construction constraint.
        /// </summary>
        public ConstructionConstraintMethod Method
            {
            get
                {
                return m_method;
                }
            }

        /// <summary>
        /// Gets the reference element used in this construction method.
        /// </summary>
        public LinearEntity2d ReferenceElement
            {
            get
                {
                return m_refElement;
                }
            }

		/// <summary>
        /// Gets the reference element 3D used in this construction method.
        /// </summary>
        public LinearEntity3d ReferenceElement3d
            {
            get
                {
                return m_refElement3d;
                }
            }

        /// <summary>
        /// Gets the reference in this construction method.
        /// </summary>
        public PointEntity2d ReferencePoint
            {
            get
                {
                return m_pointElement;
                }
            }

        /// <summary>
        /// Gets the constraint value (only in length construction constraint).
        /// </summary>
        public double ConstraintValue
            {
            get
                {
                return m_constraintValue;
                }
            }
        #endregion

        #region Public methods

        /// <summary>
        /// Checks if the ConstructionConstraint is a Sliding Point constraint, the constraint might slideover the rule,
        /// all rule's geometric entity might change and were a valid constraint.
        /// Return true if it is a Sliding Point Constraint
        /// </summary>
        public bool IsASlidingPointConstraint
            {
            get
                {
                // Only Tangent and Perpendicular count as sliding; TangentPoint and PerpPoint do
                // not, although they share angles with them.
                return (m_method == ConstructionConstraintMethod.Tangent ||
                         m_method == ConstructionConstraintMethod.Perpendicular);
                }
            }
        /// <summary>
        /// Return the angle required by the constraint.0 for tangent, PI/2 for normal and 0 for others
        /// </summary>
        public double ConstrainedAngle
            {
            get
                {
				// The angle is measured from the reference direction: 0 for tangent kinds and π/2
				// for perpendicular kinds.
				if (m_method == ConstructionConstraintMethod.Tangent || 
                    m_method == ConstructionConstraintMethod.TangentPoint)
                    return 0.0;

                if (m_method == ConstructionConstraintMethod.Perpendicular ||
                    m_method == ConstructionConstraintMethod.PerpPoint)
                    return Math.PI/2;

				// Every other method also returns 0, so a value of 0 does not tell whether the
				// method is a tangent kind.
				return 0.0; // arbitrary value
                }
            }
		/// <summary>
        /// True if it's a 3d constraint
        /// </summary>
        public bool Is3dConstraint
            {
            get
                {
                // This is decided only by whether a 3d reference element was given, not by the
                // method.
                return (m_refElement3d != null);
                }
            }
        #endregion

        }
    }
