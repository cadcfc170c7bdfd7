/*
 * Exposes ConstrainedPointEntity2dRule objects as a lightweight EC class derived from the class of
 * ECGeometricEntityReferencingRuleBinder, built on first access to Class and cached. It adds no
 * properties; it attaches only object-holder delegates. These map three relationships, each in its
 * backward direction, to three holders on the rule: the constrained point, the owner and the
 * not-mandatory owner. The ConstrainedPointEntity2d__ConstrainedPointEntity2dRule case is the
 * other end of the relationship that ECConstrainedPointEntity2dBinder handles in its forward
 * direction.
 */
using System.Linq;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using BD = Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Model.Utilities;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema.XML;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Defines the class binder for the <see cref="ConstrainedPointEntity2dRule"/> object.
    /// </summary>
    public class ECConstrainedPointEntity2dRuleBinder
    {
        private const string CLASS_ConstrainedPointEntity2dRule = "ConstrainedPointEntity2dRule";
        /// <summary>
        /// Null until the first read of Class creates the class; reused afterwards.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Returns the class derived from <see cref="ECGeometricEntityReferencingRuleBinder"/>.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Parent is the geometric-entity-referencing rule class;
                    // ConstrainedPointEntity2dRule.Create is passed as the factory for new
                    // instances.
                    m_class = ModelLightweightClass.Create<ConstrainedPointEntity2dRule>(CLASS_ConstrainedPointEntity2dRule, ECGeometricEntityReferencingRuleBinder.Class, ConstrainedPointEntity2dRule.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }
        /// <summary>
        /// Gets the object Holder for a relationship
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;
            // The as cast means an instance that is not a rule gets a null holder instead of an
            // exception.
            ConstrainedPointEntity2dRule rule = instance as ConstrainedPointEntity2dRule;
            if (rule != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "ConstrainedPointEntity2d__ConstrainedPointEntity2dRule":
                        // A forward direction breaks out of the switch, so the method ends up
                        // returning null.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { return rule.ConstrainedPointHolder; }
                        break;

                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { return rule.OwnerRuleHolder; }
                        break;

                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner":
                        // The not-mandatory owner relationship maps to Owner2RuleHolder, the
                        // mandatory one above to OwnerRuleHolder.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { return rule.Owner2RuleHolder; }
                        break;

                        // let the base class take care of it
                }
            }

            // Null for non-rule instances, unknown relationship names and forward directions.
            return objectHolder;
        }

        /// <summary>
        /// Sets the object Holder for a relationship
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation,
           IObjectHolder holder)
        {
            // Non-rule instances, forward directions and unknown relationships are ignored without
            // an assertion, unlike SetObjectHolder in ECConstrainedPointEntity2dBinder.
            ConstrainedPointEntity2dRule rule = instance as ConstrainedPointEntity2dRule;
            if (rule != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "ConstrainedPointEntity2d__ConstrainedPointEntity2dRule":
                        // Each case returns right after storing, so a call writes at most one
                        // holder field.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { rule.ConstrainedPointHolder = holder; return; }
                        break;

                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { rule.OwnerRuleHolder = holder; return; }
                        break;

                    case "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner":
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) { rule.Owner2RuleHolder = holder; return; }
                        break;

                        // let the base class take care of it
                }
            }
        }
    }
}
