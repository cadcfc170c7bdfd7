namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>Holds the transition type, pivot edge and non linear curve length of a superelevation transition point.</summary>
    public class SuperelevationTransitionPoint
        {
        /// <summary>The transition type.</summary>
        public SuperElevationTransitionType _TransitionType;
        /// <summary>The pivot edge.</summary>
        public PivotEdgeType _PivotEdge;
        /// <summary>The non linear curve length.</summary>
        public double _NonLinearCurveLength;

        /// <summary>Initializes a new instance of the <see cref="SuperelevationTransitionPoint"/> class.</summary>
        public SuperelevationTransitionPoint ()
            {
            }
        }
    }
