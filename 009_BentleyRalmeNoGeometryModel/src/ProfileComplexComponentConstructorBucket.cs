using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A bucket to contain Profile complex rule parameters
    /// </summary>
    internal class ProfileComplexComponentConstructorBucket
    {
        private Type m_constructionType;
        private ProfileEntity m_targetEntity2d;
        private ComplexRuleEntry.DirectionEnum m_direction;
        /// <summary>
        /// Reference indices in the order they were added; duplicates are kept.
        /// </summary>
        private List<Int32> m_elementIndex = new List<int>();
        /// <summary>
        /// -1 means no main reference has been set.
        /// </summary>
        private Int32 m_mainRefIndex = -1;
        
        internal ProfileComplexComponentConstructorBucket(Type constructionType)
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
        /// true if transition
        /// </summary>
        internal bool IsTransition
        {
            get { return m_constructionType == typeof(ProfileCurveBetweenElementsRule); }
        }

        /// <summary>
        /// true if LineSegment or LineFromElement
        /// </summary>
        internal bool IsLine
        {
            get
            {
                return m_constructionType == typeof(ProfileLineSegmentRule) || m_constructionType == typeof(ProfileLineFromElementRule);
            }
        }

        /// <summary>
        /// true if LineSegment or Curve2ThroughPoint
        /// </summary>
        internal bool IsFix
        {
            get
            {
                // Unlike the plan bucket, a null construction type is not counted as fixed here.
                return m_constructionType == typeof(ProfileLineSegmentRule) || m_constructionType == typeof(ProfileCurve2ThroughPointsRule);
            }
        }

        /// <summary>
        /// Last reference
        /// </summary>
        internal int LastReferenceIndex
        {
            get
            {
                // An empty list gives -1, matching the main reference marker.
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
        internal ProfileEntity TargetEntity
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
