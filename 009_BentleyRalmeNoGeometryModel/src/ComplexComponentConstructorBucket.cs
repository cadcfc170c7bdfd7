using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A bucket to contain complex rule parameters
    /// </summary>
    internal class ComplexComponentConstructorBucket
    {
        private Type m_constructionType;
        private LinearEntity2d m_targetEntity2d;
        private ComplexRuleEntry.DirectionEnum m_direction;
        /// <summary>
        /// Reference indices in the order they were added; duplicates are kept.
        /// </summary>
        private List<Int32> m_elementIndex = new List<int>();
        /// <summary>
        /// -1 means no main reference has been set.
        /// </summary>
        private Int32 m_mainRefIndex = -1;
        /// <summary>
        /// Defaults to connected until IsConnected is set to false.
        /// </summary>
        private bool m_isConnectdWithPreviousElement = true;

        internal ComplexComponentConstructorBucket(Type constructionType)
        {
            m_constructionType = constructionType;
        }

        /// <summary>
        /// Adds a refence key
        /// </summary>
        /// <param name="index"></param>
        internal void AddReferenceIndex(int index)
        {
            m_elementIndex.Add(index);
        }

        /// <summary>
        /// Adds a refence key
        /// </summary>
        /// <param name="index"></param>
        internal void AddAsMainReferenceIndex(int index)
        {
            m_elementIndex.Add(index);
            // The main index is also added to the full list, so it appears in GetReferenceIndex
            // and can be LastReferenceIndex.
            m_mainRefIndex = index;
        }

        /// <summary>
        /// Returns all references
        /// </summary>
        /// <returns></returns>
        internal IEnumerable<Int32> GetReferenceIndex()
        {
            // Returns the live list rather than a copy.
            return m_elementIndex;
        }

        /// <summary>
        /// Main reference
        /// </summary>
        internal Int32 MainReferenceIndex
        {
            get { return m_mainRefIndex; }
        }
        /// <summary>
        /// true if fillet
        /// </summary>
        internal bool IsFillet
        {
            get { return m_constructionType == typeof(FilletRule); }
        }

        /// <summary>
        /// true if LineSegment
        /// </summary>
        internal bool IsLine
        {
            get
            {
                return m_constructionType == typeof(LineSegmentRule) || m_constructionType == typeof(LineFromElementRule);
            }
        }

        /// <summary>
        /// Returns true if the linear entity has fixed points (no snapping)
        /// </summary>
        internal bool IsFix
        {
            get
            {
                // A null construction type also counts as fixed, so a bucket with no rule is
                // treated as having fixed points.
                return m_constructionType == typeof(LineSegmentRule) || m_constructionType == typeof(CircularArcRule) || m_constructionType == null;
            }
        }

        /// <summary>
        /// true if Rule exists
        /// </summary>
        internal bool IsRuled
        {
            get { return m_constructionType != null; }
        }
        /// <summary>
        /// True if this entitiy is connected with the previous
        /// </summary>
        internal bool IsConnected
        {
            get { return m_isConnectdWithPreviousElement; }
            set { m_isConnectdWithPreviousElement = value; }
        }

        /// <summary>
        /// Last reference
        /// </summary>
        internal int LastReferenceIndex
        {
            get
            {
                // -1 is returned for an empty list, the same marker used for an unset main
                // reference.
                if (m_elementIndex.Count == 0)
                {
                    return -1;
                }

                return m_elementIndex.Last();
            }
        }

        /// <summary>
        /// Returns the entity type
        /// </summary>
        internal Type RuleType
        {
            get { return m_constructionType; }
        }

        /// <summary>
        /// Target entity
        /// </summary>
        internal LinearEntity2d TargetEntity
        {
            get { return m_targetEntity2d; }
            set { m_targetEntity2d = value; }
        }
        /// <summary>
        /// Sets the target direction
        /// </summary>
        /// <param name="direction"></param>
        internal void SetTargetDirection(ComplexRuleEntry.DirectionEnum direction)
        {
            m_direction = direction;
        }

        /// <summary>
        /// Target direction
        /// </summary>
        internal ComplexRuleEntry.DirectionEnum TargetDirection
        {
            get { return m_direction; }
        }
    }
}
