/*
 * Base for rules that link a partial horizontal entity to a corridor element so that changes reach
 * the element. The constructor registers the horizontal as a mandatory owned reference and the
 * element as a mandatory owned target, then points the element back at the rule. HasImpact drops
 * change events the rule ignores, and Evaluate touches and persists the target.
 * InternalReferencedEntities adds the horizontal to the base class's references.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.GeometryModel.SuperElevation;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary>
    /// Base class for rules that create <see cref="BaseCorridorElement"/>'s.
    /// </summary>
    public abstract class BaseCorridorElementRule : EnhancedRule
    {
        #region Internal use

        internal BaseCorridorElementRule() { }
        /// <summary>
        /// Both entities are registered under their tags before the back-link is set, so the
        /// element's BaseCorridorElementRule then refers to this rule; targetCorridorElement must
        /// not be null, because its property is assigned directly.
        /// </summary>
        internal BaseCorridorElementRule(CivilModel civilModel, LinearEntity partialHorizontal, BaseCorridorElement targetCorridorElement)
            : base(civilModel)
        {
            AddMandatoryOwnedReferenceEntity((int)ReferenceTag.ReferencePartialHorizontal, partialHorizontal);
            AddMandatoryOwnedTargetEntity((int)TargetTag.TargetBaseCorridorElement, targetCorridorElement);
            targetCorridorElement.BaseCorridorElementRule = this;
        }

        private enum ReferenceTag : int
        {
            ReferencePartialHorizontal = 1,
        }

        private enum TargetTag : int
        {
            TargetBaseCorridorElement = 1,
        }

        /// <summary>
        /// Subclasses in another assembly cannot implement an internal abstract member, so they
        /// cannot derive from this class.
        /// </summary>
        internal abstract void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly();

        #endregion Internal use

        #region Properties

        #region references

        protected LinearEntity ReferencePartialHorizontal
        {
            get { return GetReferenceEntity<LinearEntity>((int)ReferenceTag.ReferencePartialHorizontal); }
        }

        #endregion references
        #region targets

        public BaseCorridorElement TargetBaseCorridorElement
        {
            get
            {
                return GetTargetEntity<BaseCorridorElement>((int)TargetTag.TargetBaseCorridorElement);
            }
        }

        #endregion targets

        #endregion Properties

        #region Protected methods

        /// <summary>
        /// Checks run in order: base rejection, embedded or relationship changes, changes on strict
        /// subclasses of BaseCorridorElement, then changes on exactly SuperElevationNamedEntity.
        /// BaseCorridorElement itself passes IsSubclassOf, and any change left after these checks
        /// counts as impact.
        /// </summary>
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
        {
            if (!base.HasImpact(changeInfo))
            { return false; }

            if (changeInfo.IsOnEmbedded || changeInfo.IsOnRelationship)
            { return false; }

            if (changeInfo.ObjectType.IsSubclassOf(typeof(BaseCorridorElement)))
            { return false; }

            if (changeInfo.ObjectType == typeof(SuperElevationNamedEntity))
            { return false; }

            return true;
        }

        /// <summary>
        /// With a null object space nothing is touched and Ok is returned; a missing target stops
        /// processing instead.
        /// </summary>
        protected override Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            if (null != objectSpace)
            {
                BaseCorridorElement targetEntity = TargetBaseCorridorElement;
                if (null == targetEntity)
                { return new RuleEvaluationReport(RuleProcessingStatus.Stopped); }
                targetEntity.Touch();
                objectSpace.PersistChanges(targetEntity);
            }
            return new RuleEvaluationReport(RuleProcessingStatus.Ok);
        }

        /// <summary>
        /// Wraps the base property so the iterator below can enumerate it.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        { return base.InternalReferencedEntities; }

        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (var entity in GetBaseInternalReferencedEntities())
                { yield return entity; }

                // The horizontal is yielded only when present, after every base entity.
                if (null != ReferencePartialHorizontal)
                { yield return ReferencePartialHorizontal; }
            }
        }
        #endregion Protected methods
    }
}
