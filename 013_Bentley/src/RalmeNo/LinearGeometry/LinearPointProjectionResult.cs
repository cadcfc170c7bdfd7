namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Result of <see cref="LinearPointProjectionSequence"/>. This object holds <see cref="LinearPointCollection"/>s.
    /// Two collections are parallel: point on 'this' with corresponding point on another.
    /// </summary>
    public class LinearPointProjectionResult
    {
        LinearPointCollection m_pointOnThis;
        LinearPointCollection m_pointOnProjected;
        bool m_pointOnProjectedReversed;

        /// <summary>
        /// The two collections are meant to be parallel: the item at index i on this element pairs
        /// with index i on the projected element. When the reversed flag is set, the projected side
        /// runs the other way.
        /// </summary>
        internal LinearPointProjectionResult(LinearPointCollection pointOnThis, LinearPointCollection pointOnProjected, bool pointOnProjectedReversed)
        {
            m_pointOnThis = pointOnThis;
            m_pointOnProjected = pointOnProjected;
            m_pointOnProjectedReversed = pointOnProjectedReversed;
        }

        /// <summary>
        /// Collection of points on this.
        /// </summary>
        public LinearPointCollection PointOnThis { get { return m_pointOnThis; } }

        /// <summary>
        /// Collection of parallel points on projected.
        /// </summary>
        public LinearPointCollection PointOnProjected { get { return m_pointOnProjected; } }

        /// <summary>
        /// True if collection is reversed.
        /// </summary>
        public bool PointOnProjectedReversed { get { return m_pointOnProjectedReversed; } }

    }
}
