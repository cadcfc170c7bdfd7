using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    ///   Sight Visibility line. 
    /// </summary>
    public class SightVisibilityLine
    {
        #region Private Variables

        /// <summary>
        /// Starts as Unacceptable, but the only constructor overwrites it.
        /// </summary>
        private SightLineType m_type = SightLineType.Unacceptable;
        private SightLineIntersectionType m_sightVisIntersectionType;
        /// <summary>
        /// The three points start at the origin, and the constructor then replaces them all.
        /// </summary>
        private DPoint3d m_startPoint = new DPoint3d(0, 0, 0);
        private DPoint3d m_endPoint = new DPoint3d(0, 0, 0);
        private DPoint3d m_objectPoint = new DPoint3d(0, 0, 0);
        private double m_eyePosDistAlong;
        private double m_objectPosDistAlong;
        /// <summary>
        /// Set from actualEndPositionDistanceAlong, which is the constructor's fourth argument,
        /// ahead of the object position.
        /// </summary>
        private double m_actualEndPosPosDistAlong;
        private double m_designSpeed;
        private double m_instantGrade;
        private double m_averageGrade;
        private double m_sightDistanceRequired;
        private double m_sightDistanceRelaxed;
        private double m_sightDistanceAchieved;
        private double m_sightDistanceAchievedViaChord;
        private bool m_displaySightLine;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sightVisLineType">Sight Visibility Type</param>        
        /// <param name="sightVisIntersectionType">Sight Visibility Intersection Type </param>
        /// <param name="eyePositionDistanceAlong">Distance along the reference horizontal where the 
        /// sight geometry is evaluated</param>        
        /// <param name="sightDistanceRequired">Requited Sight Distance</param>
        /// <param name="sightDistanceRelaxed">Relaxed Distance</param>
        /// <param name="sightDistanceAchieved">Achieved Distance</param>
        public SightVisibilityLine(SightLineType sightVisLineType, SightLineIntersectionType sightVisIntersectionType,
                                    double eyePositionDistanceAlong, double actualEndPositionDistanceAlong, 
                                    double objectPositionDistanceAlong,
                                    double designSpeed, double instantGrade, double averageGrade,
                                    double sightDistanceRequired, double sightDistanceRelaxed, double sightDistanceAchieved,
                                    double sightDistanceAchievedViaChord, DPoint3d startPoint, 
                                    DPoint3d endPoint, DPoint3d objectPoint)
        {
            // Each argument is stored as given. The constructor does not check the order of the
            // distances or compare achieved against required.
            m_type = sightVisLineType;
            m_sightVisIntersectionType = sightVisIntersectionType;
            m_eyePosDistAlong = eyePositionDistanceAlong;
            // The constructor takes the actual end position before the object position, although
            // the fields are declared the other way round. Callers must pass them in the parameter
            // order.
            m_actualEndPosPosDistAlong = actualEndPositionDistanceAlong;
            m_objectPosDistAlong = objectPositionDistanceAlong;
            m_designSpeed = designSpeed;
            m_instantGrade = instantGrade;
            m_averageGrade = averageGrade;
            m_sightDistanceRequired = sightDistanceRequired;
            m_sightDistanceRelaxed = sightDistanceRelaxed;
            // Achieved and achieved-via-chord are kept as separate values, and neither is derived
            // from the other here.
            m_sightDistanceAchieved = sightDistanceAchieved;
            m_sightDistanceAchievedViaChord = sightDistanceAchievedViaChord;
            m_startPoint = startPoint;
            m_endPoint = endPoint;
            m_objectPoint = objectPoint;
            // Every new line starts hidden, whatever its type, and only the setter turns display
            // on.
            m_displaySightLine = false;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the sight visibility line sight distance type
        /// </summary>
        public SightLineType SightVisLineType
        {
            get { return m_type; }
            // The type can be changed after construction, and nothing recomputes it from the
            // stored distances.
            set { m_type = value; }
        }

        /// <summary>
        /// Gets or sets the Sight Visibility Line Intersection type   
        /// </summary>
        public SightLineIntersectionType SightVisIntersectionType
        {
            get { return m_sightVisIntersectionType; }
            set { m_sightVisIntersectionType = value; }
        }

        /// <summary>
        /// Gets the Distance along the reference horizontal the sight distance happens
        /// </summary>
        public Double EyePositionDistanceAlongReferenceHorizontal
        {
            // Most values are read-only and fixed at construction. Only the type, the intersection
            // type, the end point and the display flag can change afterwards.
            get { return m_eyePosDistAlong; }
        }

        /// <summary>
        /// Gets the Distance along the reference horizontal the object position happens
        /// </summary>
        public Double ActualEndPositionDistanceAlongReferenceHorizontal
        {
            get { return m_actualEndPosPosDistAlong; }
        }

        /// <summary>
        /// Gets the Distance along the reference horizontal the goal (end of sight distance)happens
        /// </summary>
        public Double ObjectPositionDistanceAlongReferenceHorizontal
        {
            get { return m_objectPosDistAlong; }
        }

        /// <summary>
        /// Gets the Design Speed for sight visibility check
        /// </summary>
        public Double DesignSpeed
        {
            get { return m_designSpeed; }
        }

        /// <summary>
        /// Gets the Instantaneous grade for sight visibility check
        /// </summary>
        public Double InstantaneousGrade
        {
            get { return m_instantGrade; }
        }

        /// <summary>
        /// Gets the Average grade for sight visibility check
        /// </summary>
        public Double AverageGrade
        {
            get { return m_averageGrade; }
        }

        /// <summary>
        /// Gets the Sight Distance Required for sight visibility check
        /// </summary>
        public Double SightDistanceRequired
        {
            get { return m_sightDistanceRequired; }
        }

        /// <summary>
        /// Gets the Sight Distance Relaxed
        /// </summary>
        public Double SightDistanceRelaxed
        {
            get { return m_sightDistanceRelaxed; }
        }

        /// <summary>
        /// Gets the Sight Distance Achieved
        /// </summary>
        public Double SightDistanceAchieved
        {
            get { return m_sightDistanceAchieved; }
        }

        /// <summary>
        /// Gets the sight distance achieved via movement of the object position along a path that corresponds to the chord of the obstruction
        /// </summary>
        public Double SightDistanceAchievedViaChord
        {
            get { return m_sightDistanceAchievedViaChord; }
        }

        /// <summary>
        /// Gets the start point (position of eye) of the sight visibility line
        /// </summary>
        public DPoint3d StartPoint
        {
            get { return m_startPoint; }
        }

        /// <summary>
        /// Gets a value indicating if the sight visibility line is to be displayed
        /// </summary>
        public bool DisplaySightLine
        {
            get { return m_displaySightLine; }
            set { m_displaySightLine = value; }
        }

        /// <summary>
        /// Gets or sets the end point of the sight visibility line
        /// </summary>
        public DPoint3d EndPoint
        {
            get { return m_endPoint; }
            // The end point has a setter but the object point does not, so moving the end point
            // leaves ObjectPoint and the stored distances as they were.
            set { m_endPoint = value; }
        }

        /// <summary>
        /// Gets point of the object position along the sight visibility line
        /// </summary>
        public DPoint3d ObjectPoint
        {
            get { return m_objectPoint; }
        }
        #endregion
    }
}
