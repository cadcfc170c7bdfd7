using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Intended to control the behaviour of a PI rule.
    /// </summary>
    public class PIHelper 
        {
        #region Members, Constructors

        private PointEntry m_pointEntry;
        private FilletRule m_transitionRule;
        private LineSegmentRule m_lineSegmentRule;
        private bool m_isDesignStandard;

        /// <summary>
        /// Empty constructor for this class
        /// </summary>
        internal PIHelper()
            {
            }

        /// <summary>
        /// Creates an helper for handling a PI rule.
        /// </summary>
        internal PIHelper(PointEntry piEntry)
            {
            // The helper keeps a shallow copy, so later replacement of the caller's entry object
            // is not seen here.
            m_pointEntry = piEntry.ShallowCopy() as PointEntry;
            }
        #endregion

        #region Public properties
        /// <summary>
        /// Gets the PI entry.
        /// </summary>
        public PointEntry PointEntry
            {
            get
                {
                return m_pointEntry;
                }
            }

        /// <summary>
        /// Gets/sets the line segment rule, only used if the design standard is set.
        /// </summary>
        public LineSegmentRule LineSegmentRule
            {
            // This is only used when IsDesignStandard is set.
            get { return m_lineSegmentRule; }
            set { m_lineSegmentRule = value; }
            }

        /// <summary>
        /// Gets/sets the transition rule.
        /// </summary>
        public FilletRule TransitionRule
            {
            get { return m_transitionRule; }
            set { m_transitionRule = value; }
            }

        /// <summary>
        /// Gets/Sets True if the PI has by design standard info else False.
        /// </summary>
        public bool IsDesignStandard
            {
            get { return m_isDesignStandard; }
            set { m_isDesignStandard = value; }
            }

        #endregion
        }
    }
