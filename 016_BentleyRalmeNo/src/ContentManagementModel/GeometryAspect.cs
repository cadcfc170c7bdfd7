using B = Bentley;
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects;

//-================================================================
namespace Bentley.RalmeNo.ContentManagementModel
{
    //-================================================================
    /// <summary>
    /// This is a Leaf associated to a FeaturizedEntity, it describes the Geometry that must be associated to that FeaturizedEntity.
    /// </summary>	
    public class GeometryAspectRule : Bentley.RalmeNo.Model.Entity, Bentley.RalmeNo.Objects.RuleManagement.IDynamicRule, Bentley.RalmeNo.Objects.RuleManagement.IModelRule, Bentley.RalmeNo.Objects.RuleManagement.IRule
    {
        /// <summary>
        /// Holds the value handed back and forth through IRule.RuleState; this class only stores it
        /// and never reads it.
        /// </summary>
        private Bentley.RalmeNo.Objects.RuleManagement.RuleState m_ruleState;

        private bool m_doNotAnnotate;


        //-------------------------
        // GEOMETRY-RULE Attribute Definitions

        /// <summary>
        /// The FeaturizedEntity associated to that Geometry
        /// </summary>		
        private IObjectHolder m_featurizedEntityHolder = new ObjectHolder();

        /// <summary>
        /// The Geometry that must be represented by the FeaturizedEntity
        /// </summary>		
        private IObjectHolder m_geometryAspectHolder = new ObjectHolder();

        /// <summary>
        /// Protected constructor.
        /// </summary>	
        protected GeometryAspectRule()
            : base()
        {
        }

        /// <summary>
        /// To create a new GeometryAspectRule
        /// </summary>	
        internal static GeometryAspectRule Create()
        {
            return new GeometryAspectRule();
        }

        internal IObjectHolder GeometryAspectHolder
        {
            get { return m_geometryAspectHolder; }
            set { m_geometryAspectHolder = value; }
        }

        internal IObjectHolder FeaturizedEntityHolder
        {
            get { return m_featurizedEntityHolder; }
            set { m_featurizedEntityHolder = value; }
        }

        /// <summary>
        /// The FeaturizedEntity associated to that Geometry
        /// </summary>		
        public FeaturizedEntity FeaturizedEntity
        {
            get { return m_featurizedEntityHolder.ObjectReference as FeaturizedEntity; }
        }

        /// <summary>
        /// The Geometry that must be represented by the FeaturizedEntity
        /// </summary>		
        internal GeometryAspect GeometryAspect
        {
            get { return (m_geometryAspectHolder.ObjectReference as GeometryAspect); }
            set { m_geometryAspectHolder.ObjectReference = value; }
        }

        internal RuleState RuleState
        {
            get { return m_ruleState; }
            set { m_ruleState = value; }
        }

        //-------------------------
        // Getter/Setter

        /// <summary>
        /// The DoNotAnnotate flag.
        /// </summary>
        public bool DoNotAnnotate
        {
            get { return m_doNotAnnotate; }
            set { m_doNotAnnotate = value; }
        }

        /// <summary>
        /// Stores both the geometry aspect and the featurized entity in their holders.
        /// </summary>
        internal GeometryAspectRule(GeometryAspect geometryAspect, FeaturizedEntity featurizedEntity)
        {
            m_geometryAspectHolder.ObjectReference = geometryAspect;
            m_featurizedEntityHolder.ObjectReference = featurizedEntity;
        }

        #region IModelRule Implementation

        #region Evaluation Management

        /// <summary>
        ///  Explicit implementation , accessor for extensions ...
        /// </summary>
        ISynchronizableRule IRule.AsSynchronizable
        {
            // Returning null means this rule takes no part in synchronization.
            get { return null; }
        }

        RuleEvaluationReport IModelRule.Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            // Without a FeaturizedEntity nothing can be applied, so the evaluation is reported as
            // an error and every event is skipped.
            if (this.FeaturizedEntity == null)
                return new RuleEvaluationReport(RuleProcessingStatus.Error);

            // Detachments go through a separate first pass so an aspect that was replaced is
            // cleaned up before any attach or apply in the second pass runs.
            foreach (ObjectChangeInfo ev in changeEvents)
            {
                if (ev.CLRObject == this)
                {
                    // A removed relationship whose target still exists means the aspect was
                    // unhooked but not deleted, so it still needs its cleanup; a deleted target
                    // gets none.
                    if (ev.IsOnRelationship && ev.RelationshipChangeInfo.Action == B.EC.Persistence.ChangeSetElementState.Removed && !ev.RelationshipChangeInfo.TargetIsDeleted)
                    {
                        //-------------------------
                        // GeometryAspect has been detached since a previous evaluation, we have to notify that GeometricaAspect
                        GeometryAspect oldGeomAspect = ev.RelationshipChangeInfo.TargetCLRObject as GeometryAspect;

                        if (oldGeomAspect != null)
                        {
                            oldGeomAspect.HandleDetachmentOfEntity(objectSpace, this.FeaturizedEntity, info);
                            //--------------
                            // NOTE : no further object change for oldGeomAspect are handled in this event, important discrimination to ease the "Undo" process.
                            // HandleDetachmentOfEntity in GeometryAspect is doing a cleanup, we must let the Undo make the opposite.
                        }
                    }
                }
            }

            // Second pass: each event is routed by its source, which is this rule, its current
            // aspect, a template, or a representation of the entity.
            foreach (ObjectChangeInfo ev in changeEvents)
            {
                if (ev.CLRObject == this)
                {
                    //-------------------------
                    // GeometryAspect has been added to the GeometryAspectRule we must notify FeaturizedEntity and add the new GeometricAspect.
                    if (ev.IsOnRelationship)
                    {
                        if (ev.RelationshipChangeInfo.Action == B.EC.Persistence.ChangeSetElementState.New)
                        {
                            // Attach comes before Apply so the aspect knows about the entity
                            // before it changes it.
                            this.GeometryAspect.HandleAttachmentOfEntity(objectSpace, this.FeaturizedEntity, info);
                            this.GeometryAspect.Apply(objectSpace, this.FeaturizedEntity, ev, info);
                        }
                    }
                    //-------------------------
                    // GeometryAspect properties on the GeometryAspectRule have changed, we have to redefined FeaturizedEntity accordingly.
                    else if (ev.IsOnApplicationData)
                    {
                        // Property changes only trigger attach and apply when the rule itself is
                        // new; modified property events are ignored here.
                        if (ev.Action == B.EC.Persistence.ChangeSetElementState.New)
                        {
                            this.GeometryAspect.HandleAttachmentOfEntity(objectSpace, this.FeaturizedEntity, info);
                            this.GeometryAspect.Apply(objectSpace, this.FeaturizedEntity, ev, info);
                        }
                    }
                }
                else if (ev.CLRObject == this.GeometryAspect)
                {
                    // This is the same object as this.GeometryAspect, so detach and re-attach run
                    // on the same instance to reset its state on the entity.
                    GeometryAspect elem = ev.CLRObject as GeometryAspect;

                    //-------------------------
                    // If GeometryAspect has been changed, we need first to detach the old GeometryAspect, 
                    // then the new GeometryAspect has to be applied
                    //-------------------------

                    //-------------------------
                    // The old GeometryAspect has been detached from the current rule
                    // Handle the detachment change
                    if (elem != null)
                    {
                        elem.HandleDetachmentOfEntity(objectSpace, this.FeaturizedEntity, info);
                    }

                    //-------------------------
                    // The new GeometryAspect has been attached to the current rule
                    // Handle the attachment change
                    this.GeometryAspect.HandleAttachmentOfEntity(objectSpace, this.FeaturizedEntity, info);

                    this.GeometryAspect.Apply(objectSpace, this.FeaturizedEntity, ev, info);
                }
                else if (ev.CLRObject.GetType() == typeof(ElementTemplate))
                {
                    // Any template change re-applies the aspect; the template is not checked to be
                    // this entity's own.
                    this.GeometryAspect.Apply(objectSpace, this.FeaturizedEntity, ev, info);
                }
                else
                {
                    FeaturizedEntity feature = ev.CLRObject as FeaturizedEntity;

                    //----------------------------
                    // If we modify a representation of the current rule's FeaturizedEntity, we have to propagate the changes
                    if (feature != null && ev.IsOnRelationship && ev.RelationshipChangeInfo.Action == B.EC.Persistence.ChangeSetElementState.New)
                    {
                        // When a new IsRepresentationOf relationship appears, the target of that
                        // link is the entity to test, not the event source.
                        if (ev.RelationshipChangeInfo.RelationClass.Name == "FeaturizedEntity__FeaturizedEntity_IsRepresentationOf")
                        {
                            feature = ev.RelationshipChangeInfo.TargetCLRObject as FeaturizedEntity;
                        }
                    }

                    if (feature != null && this.GeometryAspect != null && feature.IsRepresentationOf(this.FeaturizedEntity) == true)
                    {
                        //// NB : Verify that geometry rule of featurized entity is the same that this (if it has one)
                        if (feature.GeometryAspect == null || feature.GeometryAspect == this.GeometryAspect)
                        {
                            this.GeometryAspect.Apply(objectSpace, feature, ev, info);
                        }
                    }
                }
            }
            return new RuleEvaluationReport(RuleProcessingStatus.Successful);
        }

        EvaluationMode IRule.EvaluationMode
        {
            // Lazy mode lets the engine put off evaluation instead of running it on every change.
            get { return EvaluationMode.Lazy; }
        }

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
        {
            return GetImpactOnTargets();
        }

        private IEnumerable<RuleImpactOnTarget> GetImpactOnTargets()
        {
            if (this.FeaturizedEntity == null)
                yield break;

            //-------------------------
            // Rule has impact on current FeaturizedEntity modification
            yield return new RuleImpactOnTarget(B.EC.Persistence.ChangeSetElementState.Modified, this.FeaturizedEntity, true, false);

            //-------------------------
            // Rule has also impact on all the representations of the current FeaturizedEntity
            foreach (FeaturizedEntity representation in this.FeaturizedEntity.GetRepresentations())
            {
                yield return new RuleImpactOnTarget(B.EC.Persistence.ChangeSetElementState.Modified, representation, true, false);
            }
        }

        bool IRule.IsInterestedByPresentationChanges
        {
            get
            {
                //Since the activity of the GeometryAspect turns false when there
                //is a selection of the Annotation in the CaD system, it's wrong its PresentationChanges to depend on the GeometryAspect cipertSymbologyActif.
                //The rule has the minimal informations to set Dirty state and propagate the changes when the PresentationChange was got.
                return true;
            }
        }

        bool IRule.IsInterestedByChangeForPresentation
        {
            get { return false; }
        }

        bool IRule.HasImpact(ObjectChangeInfo changeInfo)
        {
            if (this.FeaturizedEntity == null)
                return false;

            //--------------
            // Rule has impact when the rule itself has changed 
            // (when the relationship to FeaturizedEntity and GeometryAspect has been modified as well as the GeometricAspect properties change)
            if (changeInfo.CLRObject == this)
            {
                //--------------
                // Rule has impact when the rule itself has changed on the relationship
                if (changeInfo.IsOnRelationship)
                {
                    // Relationship changes count only while the target survives, which matches the
                    // detach handling in Evaluate.
                    if (!changeInfo.RelationshipChangeInfo.TargetIsDeleted)
                        return true;
                }
                //--------------
                // Rule has impact when the rule itself is new
                else if (changeInfo.Action == B.EC.Persistence.ChangeSetElementState.New)
                {
                    return true;
                }
            }
            //--------------
            // Rule has impact when the GeometryAspect has changed
            else if (changeInfo.CLRObject == this.GeometryAspect)
            {
                return true;
            }
            //--------------
            // Rule has impact when its Template has changed
            else if (changeInfo.CLRObject.GetType() == typeof(ElementTemplate))
            {
                return true;
            }
            //--------------
            // If we modify a representation of the current rule's FeaturizedEntity, we have to propagate the changes
            else if (!changeInfo.IsOnPresentation)
            {
                FeaturizedEntity feature = changeInfo.CLRObject as FeaturizedEntity;

                if (feature != null && feature.IsRepresentationOf(this.FeaturizedEntity) == true)
                {
                    return true;
                }
            }

            return false;
        }
        #endregion

        #region IRule Implementation 

        RuleState IRule.RuleState
        {
            get { return this.RuleState; }
            set { this.RuleState = value; }
        }

        bool IRule.EvaluateOnNew
        {
            get { return true; }
        }

        /// <summary>
        /// Helper that return the impact on targets performed in this rule's processing (for propagation of this modification)
        /// It's the approach to implement user policy to protect some objects from modification.
        /// </summary>
        /// <param name="objectTracker">The object space to use to evaluate</param>
        /// <param name="changeEvents">The list of changes that need an evaluation by the rule</param>
        /// <returns>An enumeration of potentially impacted targets</returns>
        IEnumerable<RuleImpactOnTarget> IDynamicRule.GetDynamicImpactOnTargets(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents)
        {
            foreach (ObjectChangeInfo ev in changeEvents)
            {
                if (ev.IsOnPresentation == false)
                {
                    FeaturizedEntity feature = ev.CLRObject as FeaturizedEntity;

                    // Read-only representations are left out of the dynamic impact, yet
                    // EvaluateWhenReadOnly is still true for the rule itself.
                    if (feature != null && feature.IsRepresentationOf(this.FeaturizedEntity) == true && objectTracker.IsReadOnly(feature) == false)
                    {
                        yield return new RuleImpactOnTarget(B.EC.Persistence.ChangeSetElementState.Modified, feature, true, false);
                    }
                }
            }
        }

        /// <summary>
        /// A read only state do not stop this rule.
        /// </summary>
        bool IRule.EvaluateWhenReadOnly
        {
            get { return true; }
        }

        /// <summary>
        /// Retrieves the instances that are required by this rule's process
        /// </summary>
        IEnumerable<RuleInterestReference> IRule.GetInterests()
        {
            // There is exactly one interest, the current aspect, which matches
            // CanHaveManyInterests being false; it may be null.
            yield return new RuleInterestReference(this.GeometryAspect);
        }

        /// <summary>
        /// Never multiple
        /// </summary>
        bool IRule.CanHaveManyInterests { get { return false; } }

        #endregion
        #endregion

        /// <summary>
        /// Model integrity implementation
        /// </summary>
        /// <param name="report">Integrity reporting</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            //----------------------
            // Logging if GeometryAspect element is missing

            if (this.GeometryAspect == null)
            {
                // The true flag is passed the same way for both missing links.
                report.AddLog(true, this, " : Missing GeometryAspect.");
            }

            if (this.FeaturizedEntity == null)
            {
                //----------------------
                // Logging if FeaturizedEntity element is missing

                report.AddLog(true, this, " : Missing FeaturizedEntity.");
            }
        }
    }

    /// <summary>
    /// Named set of geometry aspects; entries are created through a GeometryAspectFactory on
    /// demand.
    /// </summary>
    public class GeometryAspectNameSet : Bentley.RalmeNo.Model.NamedEntitySetEmbedding
    {
        //-------------------------
        // Constructor
        //-------------------------
        protected GeometryAspectNameSet() : base() { }

        //-------------------------
        // Factory methods
        //-------------------------

        internal static GeometryAspectNameSet Create()
        {
            return new GeometryAspectNameSet();
        }

        //-------------------------
        // Public methods
        //-------------------------

        public GeometryAspect Add(string name, GeometryAspectFactory factory)
        {
            // The cast yields null if the entity that was created or found under this name is not
            // a GeometryAspect.
            return base.Add(name, new Factory(factory)) as GeometryAspect;
        }

        public GeometryAspect Get(string name)
        {
            return base.Get(name) as GeometryAspect;
        }

        public abstract class GeometryAspectFactory
        {
            public abstract GeometryAspect CreateGeometryAspect();
            public abstract string Suffix { get; }
        }

        /// <summary>
        /// Adapts a GeometryAspectFactory to the model's INamedEntityFactory contract.
        /// </summary>
        private class Factory : Bentley.RalmeNo.Model.INamedEntityFactory
        {
            private GeometryAspectFactory m_provider;

            public Factory(GeometryAspectFactory provider)
            {
                m_provider = provider;
            }

            public Bentley.RalmeNo.Model.INamedEntity CreateEntity()
            {
                if (m_provider != null)
                {
                    return m_provider.CreateGeometryAspect();
                }

                // A null provider makes CreateEntity return null, while Suffix throws
                // NullReferenceException in that case.
                return null;
            }

            public string Suffix
            {
                // No null check here, unlike CreateEntity.
                get { return m_provider.Suffix; }
            }
        }

    }
}
