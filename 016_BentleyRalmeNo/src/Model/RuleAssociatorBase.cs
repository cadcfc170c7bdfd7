using System.Collections.Generic;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Objects.Data;
using ADMS = Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Links a reference entity and an associated entity. As shown, evaluation reports nothing and
    /// the integrity check adds nothing.
    /// </summary>
    public class RuleAssociatorBase : EnhancedRule
    {
        #region Construction
        
        protected RuleAssociatorBase() { }
        static internal RuleAssociatorBase Create()
        {
            return new RuleAssociatorBase();
        }
        
        /// <summary>
        /// Construction of the rule.
        /// </summary>
        /// <param name="referenceEntity">The reference entity. Do not serialise as a reference, so if the reference has been removed neither the real reference nor this guy will be serialized.</param>
        /// <param name="associatedEntity">The associated entity. Always serialised as a reference due to multiple way referencing. It gives the possibility to have relation to more than one element, or to mandatory detect if the rule cannot be applied on the reference.</param>
        public RuleAssociatorBase(Entity referenceEntity, Entity associatedEntity)
        {
            // The casts turn the enum values into entry tags, with ReferenceEntity as 0 and
            // AssociatedEntity as 1. Reordering the enum would change which stored entry each
            // accessor reads.
            AddMandatoryTargetEntity((uint)BaseEntryTag.ReferenceEntity, referenceEntity);
            AddMandatoryReferenceEntity((uint)BaseEntryTag.AssociatedEntity, associatedEntity);
        }

        /// <summary>
        /// Entries accessor
        /// </summary>
        public enum BaseEntryTag : int { ReferenceEntity, AssociatedEntity }
        #endregion

        #region Evaluate

        /// <summary>
        /// Evaluate the rule
        /// </summary>
        /// <param name="objectSpace">Current object space</param>
        /// <param name="changeEvents">Changes</param>
        /// <param name="info">The dependency cycle</param>
        /// <returns>Report of evaluation</returns>
        protected override ADMS.RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Returns an empty report, so this base rule makes no changes when evaluated.
            return new ADMS.RuleEvaluationReport();
        }
        #endregion

        #region Entities accessors

        /// <summary>
        /// Reference Entity accessor
        /// </summary>
        public Entity ReferenceEntity
        {
            // Must use the same tag and the same target kind that the constructor used to store
            // this entity.
            get { return this.GetTargetEntity<Entity>((uint)BaseEntryTag.ReferenceEntity); }
        }
        /// <summary>
        /// Associated Entity accessor
        /// </summary>
        public Entity AssociatedEntity
        {
            get { return this.GetReferenceEntity<Entity>((uint)BaseEntryTag.AssociatedEntity); }
        }
        #endregion

        #region Check Integrity

        /// <summary>
        /// Check the integrity of the rule
        /// </summary>
        /// <param name="report">The integrity report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        #endregion
    }
}
