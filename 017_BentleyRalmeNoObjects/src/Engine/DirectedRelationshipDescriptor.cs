/*
 * Reads a directed relationship once, at construction, into public boolean flags computed by
 * ECHelpers and DirectedRelationshipHelper, so callers can test plain fields instead of querying
 * the relationship again. Two cardinality properties are not cached: they look at the
 * relationship's direction and constraints on every read. The descriptor keeps the relationship it
 * was built from and returns it unchanged.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Logging;

namespace Bentley.RalmeNo.Objects.Engine
{
    internal class DirectedRelationshipDescriptor
    {
        #region Class Members

        /// <summary>
        /// The relationship every flag is computed from; both cardinality getters read it on each
        /// access, so it must be non-null for them to work.
        /// </summary>
        private DirectedRelationship m_directedRelationship;
        public bool IsMandatory;
        public bool IsImplicit;
        public bool IsNotMandatory;
        public bool IsOrdered;
        public bool NoPersistChangePropagation;
        public bool NoChangePropagationToParent;
        public bool NoReferenceModificationPropagation;
        public bool Embeds;
        public bool Holds;
        public bool IsEmbeddedBy;
        public bool IsHeldBy;
        public bool ReferenceRelationship;
        public bool ForceReferenceRelationshipChange;
        public bool CanReferenceAnotherModel;
        public bool CanBeUnresolved;
        public bool ReferenceCanHaveUnresolved;
        public bool IgnoreUnresolvedCheck;
        public bool IsDependency;
        public bool IsTargetNamed;
        public bool HasTargetProperties;
        public bool IsSourceNamed;
        public bool HasSourceProperties;

        /// <summary>
        /// Looks at the far (related) end: with Forward direction that is the Target constraint,
        /// otherwise the Source. It returns true whenever the upper limit is bounded, so a 0..3
        /// constraint also gives true and only an unbounded one such as 0..* gives false.
        /// </summary>
        public bool IsRelatedCarinalityOne
        {
            get
            {
                IECRelationshipConstraint constraint;
                if (m_directedRelationship.RelatedDirection == RelatedInstanceDirection.Forward)
                    constraint = m_directedRelationship.RelationshipClass.Target;
                else
                    constraint = m_directedRelationship.RelationshipClass.Source;

                return !constraint.Cardinality.IsUpperLimitUnbounded();
            }
        }

        /// <summary>
        /// Mirror of IsRelatedCarinalityOne for the near end: Forward direction uses the Source
        /// constraint, any other direction uses the Target.
        /// </summary>
        public bool IsThisCarinalityOne
        {
            get
            {
                IECRelationshipConstraint constraint;
                if (m_directedRelationship.RelatedDirection == RelatedInstanceDirection.Forward)
                    constraint = m_directedRelationship.RelationshipClass.Source;
                else
                    constraint = m_directedRelationship.RelationshipClass.Target;

                return !constraint.Cardinality.IsUpperLimitUnbounded();
            }
        }
        #endregion

        public DirectedRelationshipDescriptor(ModelLightweightClass lwClass, DirectedRelationship directedRelationship)
        {
            // Assigned first because every helper call below reads the field rather than the
            // parameter.
            m_directedRelationship = directedRelationship;
            IsMandatory = ECHelpers.IsMandatory(m_directedRelationship);
            // Computed from the relationship class alone, so it does not depend on direction,
            // unlike the other flags.
            IsImplicit = ECHelpers.IsImplicit(m_directedRelationship.RelationshipClass);
            IsNotMandatory = ECHelpers.IsNotMandatory(m_directedRelationship);
            IsOrdered = ECHelpers.IsOrdered(m_directedRelationship);
            NoPersistChangePropagation = ECHelpers.NoPersistChangePropagation(m_directedRelationship);
            NoReferenceModificationPropagation = ECHelpers.NoReferenceModificationPropagation(m_directedRelationship);
            NoChangePropagationToParent = ECHelpers.NoChangePropagationToParent(m_directedRelationship);
            Embeds = DirectedRelationshipHelper.Embeds(m_directedRelationship);
            Holds = DirectedRelationshipHelper.Holds(m_directedRelationship);
            IsEmbeddedBy = DirectedRelationshipHelper.IsEmbeddedBy(m_directedRelationship);
            IsHeldBy = DirectedRelationshipHelper.IsHeldBy(m_directedRelationship);
            ForceReferenceRelationshipChange = ECHelpers.ForceReferenceRelationshipChange(m_directedRelationship);
            CanReferenceAnotherModel = ECHelpers.CanReferenceAnotherModel(m_directedRelationship);
            CanBeUnresolved = ECHelpers.CanBeUnresolved(m_directedRelationship);
            ReferenceCanHaveUnresolved = ECHelpers.ReferenceCanHaveUnresolved(m_directedRelationship);
            IgnoreUnresolvedCheck = ECHelpers.IgnoreUnresolvedCheck(m_directedRelationship);
            IsDependency = ECHelpers.IsDependency(m_directedRelationship);
            IsTargetNamed = ECHelpers.IsTargetNamed(m_directedRelationship);
            HasTargetProperties = ECHelpers.HasTargetProperties(m_directedRelationship);
            IsSourceNamed = ECHelpers.IsSourceNamed(m_directedRelationship);
            HasSourceProperties = ECHelpers.HasSourceProperties(m_directedRelationship);

            // The cast to object makes the null test a reference comparison that skips any
            // overloaded == on ModelLightweightClass. With no class given, the flag is false.
            ReferenceRelationship = (object)lwClass != null ? lwClass.ReferenceRelationship(m_directedRelationship) : false;
        }

        /// <summary>
        /// Returns the instance given to the constructor, for callers that need more than the
        /// cached flags.
        /// </summary>
        public DirectedRelationship DirectedRelationship
        {
            get { return m_directedRelationship; }
        }
    }
}
