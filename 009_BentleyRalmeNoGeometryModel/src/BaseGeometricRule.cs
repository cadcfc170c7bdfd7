using System;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Base geometric rule that implements common functionality to manage errors for Civil Geometric rules.
    /// </summary>
    public abstract class BaseGeometricRule : BaseConstrainedPointOwnerRule
        {
        /// <summary>
        /// Creates a new geometric rule.
        /// </summary>
        public BaseGeometricRule() 
            {
            }

        /// <summary>
        /// Base constructor. CivilModel injected inserts the rule into the model rule store. Will be in the inconsistent state
        /// until a target is added.
        /// </summary>
        /// <param name="civilModel">The Civil Model to insert the rule into.</param>
        public BaseGeometricRule(CivilModel civilModel) : base(civilModel)
            {
            }

        /// <summary>
        /// Base constructor. Will set the target.
        /// </summary>
        /// <param name="civilModel">The Civil Model to insert the rule into.</param>
        /// <param name="target">The target of the geometric rule.</param>
        /// <param name="targetIsOwned">True to indicate the target is to be owned by this rule. If false, the target is simply driven.</param>
        protected BaseGeometricRule(CivilModel civilModel, GeometricEntity target, bool targetIsOwned) : this(civilModel)
            {
            // The constructor chain has already inserted the rule into the model, so the target
            // can be attached under TargetEntityTag straight away. Owned and driven targets use
            // different add calls.
            if (targetIsOwned)
                AddDrivenOwnedTargetEntity(TargetEntityTag, target);
            else
                AddDrivenTargetEntity(TargetEntityTag, target);
            // Runs after the target is attached, so overrides of AmendTarget can read it back
            // through TargetEntity. The entity may not be in the repository yet, so no IO is done
            // here.
            AmendTarget(target);
            }

        /// <summary>
        /// An embedded rule, if any, associated with this rule. The embedded rule can also be a BaseGeometricRule.
        /// It is the responsibility of the owner rule (this rule) to call an embedded rule's inner methods, e.g. Evaluate.
        /// </summary>
        public virtual BaseGeometricRule EmbeddedRule
            {
            get { return null; }
            }

        /// <summary>
        /// The method called when the matching consumer rule is being evaluated.
        /// </summary>
        /// <param name="objectSpace">The geometric model (as a read/write object space) being evaluated.</param>
        /// <param name="changeEvents">The list of changes that occurred prior to this rule evaluation.</param>
        /// <returns>The report of the evaluation.</returns>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // EvaluateTarget runs only when pre-evaluation succeeds. Otherwise nothing is
            // evaluated and Success is still returned.
            if (OnPreEvaluation(objectSpace, changeEvents) == TargetEvaluationStatus.Accepted)
                {
                try
                    {
                    EvaluateTarget(objectSpace);
                    }
                catch (NullReferenceException)
                    {
                    // A null reference raised while evaluating becomes an InculpableFailures
                    // report instead of an exception. Any other exception type still propagates,
                    // after OnPostEvaluation has run.
                    return new RuleEvaluationReport(RuleProcessingStatus.InculpableFailures);
                    }
                finally
                    {
                    // In the finally block, so post-evaluation runs after both a normal finish and
                    // a caught failure.
                    OnPostEvaluation(objectSpace, changeEvents);
                    }
                }
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }

        /// <summary>
        /// The method called by the main Evaluate method when the matching consumer rule is being evaluated.
        /// </summary>
        /// <param name="objectSpace">The geometric model being evaluated.</param>
        protected abstract void EvaluateTarget(IObjectTracker objectSpace);

        /// <summary>
        /// Post evaluation method.
        /// </summary>
        /// <param name="objectSpace">The object space used for post operations.</param>
        /// <param name="changeEvents">The set of changes that triggered the rule.</param>
        protected virtual void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
            {
            }

        /// <summary>
        /// Gets the target of the rule, this is the ICE producing the geometric target.
        /// </summary>
        public abstract GeometricEntity TargetGeometricEntity
            {
            get;
            }

        /// <summary>
        /// Method to override if the target changed impact on the target is well defined. Implement this method to return
        /// the kind of changes that the rule does on the target once evaluated.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
            {
            // An iterator body cannot call base members directly, so the base sequence is reached
            // through the helper below.
            foreach (RuleImpactOnTarget impactOnTarget in BaseGetTargetChangesInternal())
                yield return impactOnTarget;
            }

        /// <summary>
        /// Calls the base class implementation of GetTargetChangesInternal, so that it can be used from the iterator above.
        /// </summary>
        /// <returns></returns>
        IEnumerable<RuleImpactOnTarget> BaseGetTargetChangesInternal()
            {
            return base.GetTargetChangesInternal();
            }

        /// <summary>
        /// Add a new error or warning object status.
        /// </summary>
        /// <param name="applicationId">The application identifier for the note.</param>
        /// <param name="errorType">If the note is an error or warning.</param>
        /// <param name="errorTag">A tag associated with this error by the consumer entity.</param>
        /// <param name="objectName">Name of the object at fault.</param>
        /// <param name="shortMessage">Short message used by display controls.</param>
        /// <param name="longMessage">Extended description shown in detail.</param>
        /// <param name="spriteLocation">The X, Y and Z location of the note in the model.</param>
        /// <param name="geometricSpace">The Horizontal, Vertical or 3D plan space.</param>
        public ObjectStatus AddGeometricObjectStatus
            (
            string applicationId,
            ObjectStatusCategory.ObjectStatusCategoryType errorType,
            uint errorTag,
            string objectName,
            string shortMessage,
            string longMessage,
            DPoint3d spriteLocation,
            GeometricSpace geometricSpace
            )
            {
            // A rule not inserted into a model has nowhere to record the status, so null is
            // returned and nothing is added.
            if (CivilModel == null)
                return null;
            ObjectStatusCategory category = null;
            switch (errorType)
                {
                case ObjectStatusCategory.ObjectStatusCategoryType.Error:
                    category = CivilModel.ErrorsCategory;
                    break;
                case ObjectStatusCategory.ObjectStatusCategoryType.Information:
                    category = CivilModel.InformationCategory;
                    break;
                case ObjectStatusCategory.ObjectStatusCategoryType.Warning:
                    category = CivilModel.WarningsCategory;
                    break;
                }
            // Only Error, Information and Warning map to a category. Any other enum value, or a
            // model whose category is null, ends up here.
            if (category == null)
                {
                throw new Exception("Unknown  ObjectStatusCategory type.");
                }
            GeometricObjectStatus objectStatus = new GeometricObjectStatus(category, applicationId, objectName, shortMessage, longMessage, spriteLocation, geometricSpace);
            //errors and warnings have negative tags
            AddNotMandatoryOwnedTargetEntity(-(int)errorTag, objectStatus);
            return objectStatus;
            }

        /// <summary>
        /// Function to implement if it is possible to reverse the target. This is not always the case.
        /// </summary>
        internal virtual void Reverse()
            {
            }

        /// <summary>
        /// Gets the entries of this rule whose referenced parameter is constrained.
        /// </summary>
        public virtual IList<Entry> EntriesAffectedByRule
            {
            get
                {
                List<Entry> entries = new List<Entry>();
                // Only entries whose referenced object is a constrained Parameter are returned.
                // Other entries are skipped, and an empty list comes back when there are none.
                foreach (Entry entry in Entries)
                    {
                    Parameter param = entry.ReferencedObject as Parameter;
                    if (param != null && param.IsConstrained)
                        {
                        entries.Add(entry);
                        }
                    }
                return entries;
                }
            }

        /// <summary>
        /// Gets the target entity.
        /// </summary>
        protected GeometricEntity TargetEntity
            {
            get { return GetTargetEntity<GeometricEntity>(TargetEntityTag); }
            }

        /// <summary>
        /// Method to override in derived classes to take additional steps after target is constructed.
        /// </summary>
        /// <param name="entity">The new target of this geometric rule.</param>
        /// <remarks>
        /// The implementation of AmendTarget must not perform or depend on any IO, as the
        /// entity may not have been added to the parent repository yet.
        /// </remarks>
        protected virtual void AmendTarget(GeometricEntity entity)
            {
            }

        /// <summary>
        /// Sets the target entity. Note each instantiable derived class should define its own Set method
        /// in order to provide type safety and overloads where applicable.
        /// </summary>
        /// <param name="target">The target entity.</param>
        protected void SetTargetEntity(GeometricEntity target)
            {
            // All entities under the tag are cleared first, so at most one target remains before
            // the new driven one is added.
            this.RemoveTargetEntities(TargetEntityTag);
            AddDrivenTargetEntity(TargetEntityTag, target);
            AmendTarget(target);
            }

        /// <summary>
        /// Replaces the target entity. Note each instantiable derived class should define its own Replace method
        /// in order to provide type safety and overloads where applicable.
        /// </summary>
        /// <param name="target">The target entity.</param>
        protected void ReplaceTargetEntity(GeometricEntity target)
            {
            ReplaceTargetEntity(TargetEntityTag, TargetEntity, target);
            AmendTarget(target);
            }

        /// <summary>
        /// In order to change the ownership of the target entity, this method needs to be implemented in every
        /// Set/ReplaceTargetEntity method.
        /// Change the ownership of the target - e.g. owned by this rule, or driven by the rule.
        /// </summary>
        /// <param name="owned"></param>
        public void ChangeTargetEntityOwnedStatus(bool owned)
            {
            // The target is detached and then re-added with the new ownership. When there is no
            // target, nothing changes.
            GeometricEntity target = TargetEntity;
            if (target != null)
                {
                this.RemoveTargetEntity(TargetEntityTag, target);
                if (owned)
                    SetOwnedTargetEntity(target);
                else
                    SetTargetEntity(target);
                }
            }

        /// <summary>
        /// Sets the target entity aggregated by this rule.
        /// </summary>
        /// <param name="target">The target entity.</param>
        protected void SetOwnedTargetEntity(GeometricEntity target)
            {
            this.RemoveTargetEntities(TargetEntityTag);
            AddDrivenOwnedTargetEntity(TargetEntityTag, target);
            AmendTarget(target);
            }

        /// <summary>
        /// Removes the target entity.
        /// </summary>
        protected void RemoveTargetEntity()
            {
            GeometricEntity target = TargetEntity;
            if (target != null)
                {
                this.RemoveTargetEntity(TargetEntityTag, target);
                }
            }

        /// <summary>
        /// The target tag/name of the rule.
        /// </summary>
        protected abstract uint TargetEntityTag { get; }

        }
    }
