using Bentley.RalmeNo.Model.Element;
using Bentley.RalmeNo.Modeling.Exceptions;
using Bentley.RalmeNo.Objects.RuleManagement.Item;
using Bentley.Civil.Roadway.Common;
using Bentley.Civil.Roadway.Geometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// A Vertical PI that the user can add features to
    /// </summary>
    public class VPIHelper
        {
        /// <summary>
        /// creates a PI helper from a passed point entry.
        /// </summary>
        /// <param name="piEntry"></param>
        internal VPIHelper(PointEntry piEntry)
            {
            // The entry is copied shallowly, so reassigning its fields leaves the caller's entry
            // alone, while objects shared by reference stay shared. The cast yields null if the
            // copy is not a PointEntry, and a null piEntry throws before any copy is made.
            m_pointEntry = piEntry.ShallowCopy() as PointEntry;
            }

        /// <summary>
        /// This returns the copy made at construction, not the entry that was passed in.
        /// </summary>
        public PointEntry PointEntry { get { return m_pointEntry; } }

        /// <summary>
        /// Defines the slope to the next element, if any (overrides radius/parameter of a following transition)
        /// </summary>
        public SlopeEntry SlopeEntry
            {
            get
                {
                // When set, this slope takes precedence over the radius or parameter of the
                // following transition.
                return m_slopeEntry;
                }
            set
                {
                m_slopeEntry = value;
                }
            }

        /// <summary>
        /// Defines a parameter of a transition to be constructed at the PI.  Ignored if a radius is defined.
        /// </summary>
        public VerticalCurveParameterEntry VerticalCurveParameterEntry
            {
            get
                {
                // This is used only when Radius is null, so both may be set at once, with the
                // radius winning.
                return m_vcParameter;
                }
            set
                {
                m_vcParameter = value;
                }
            }

        /// <summary>
        /// Defines a radius of a transition to be constructed at the PI.
        /// </summary>
        public RadiusEntry Radius
            {
            get
                {
                return m_radius;
                }
            set
                {
                m_radius = value;
                }
            }

        /// <summary>
        /// Defines the length to the next PI (for symmetrical VCs).
        /// </summary>
        public DistanceEntry LengthEntry
            {
            get
                {
                // This single length applies to symmetrical curves; Length1Entry and Length2Entry
                // hold the two sides of a non-symmetrical one. Nothing here stops both kinds from
                // being set.
                return m_length;
                }
            set
                {
                m_length = value;
                }
            }

        /// <summary>
        /// Defines the length to the next PI (for non-symmetrical VCs).
        /// </summary>
        public DistanceEntry Length1Entry
            {
            get
                {
                return m_length1;
                }
            set
                {
                m_length1 = value;
                }
            }

        /// <summary>
        /// Defines the length to the next PI (for non-symmetrical VCs).
        /// </summary>
        public DistanceEntry Length2Entry
            {
            get
                {
                return m_length2;
                }
            set
                {
                m_length2 = value;
                }
            }

        public ProfileLineSegmentRule ProfileLineSegmentRule
            {
            get
                {
                return m_ProfileLineSegmentRule;
                }
            set
                {
                m_ProfileLineSegmentRule = value;
                }
            }

        public ProfileCurveBetweenElementsRule TransitionRule
            {
            get
                {
                return m_transitionRule;
                }
            set
                {
                m_transitionRule = value;
                }
            }

        /// <summary>
        ///  Definition is from Design Standard - true, or User Defined - false.
        /// </summary>
        public bool IsDesignStandard
            {
            get
                {
                return m_isDesignStandard;
                }
            set
                {
                m_isDesignStandard = value;
                }
            }

        /// <summary>
        /// Every field except m_pointEntry starts as null, or false for the flag, until it is set
        /// through its property; readers must handle null for each one.
        /// </summary>
        private PointEntry m_pointEntry;
        private SlopeEntry m_slopeEntry;
        private VerticalCurveParameterEntry m_vcParameter; 
        private RadiusEntry m_radius;
        private DistanceEntry m_length;
        private DistanceEntry m_length1;
        private DistanceEntry m_length2;
        private ProfileCurveBetweenElementsRule m_transitionRule;
        private ProfileLineSegmentRule m_ProfileLineSegmentRule;
        private bool m_isDesignStandard;
        }
    }
