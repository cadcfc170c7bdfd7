using System.Collections.Generic;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.DomainObjects.Rules;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Dgn;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.EC.Persistence;
using Bentley.Logging;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.Data;
using Bentley.EC.Persistence.Cache.Sync;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A SlaveGraphic represents the native UGM (Unified Graphics Model) that instances in
    /// Unified Feature Model Data could only have prior to the Geometric Model.
    /// <para/>
    /// Prior to the Geometric Model a Feature in a Unified Feature Model could 
    /// either directly represent native dgn elements (including the ugm
    /// elements specialUGMLineString/Shape and specialUGMTEXT) or "link" to them.
    /// <para/>
    /// The SlaveGraphic is used, in conjunction with a GraphicalLink, to support
    /// displaying native elements, native ugm or otherwise, in the Geometric Model context.
    /// Position is based on the parent GraphicContainer(Scene), so the scene context is necessary
    /// to convert 2d elements (such as LinearEntity2dInPlan) into 3d space.
    /// <para/>
    /// When in a DGN file, these instances of SlaveGraphic are actually native dgn elements with an EC class
    /// (Cif_SlaveGraphic) with a one-to-one relationship to the containing Scene.
    /// </summary>
    public sealed class SlaveGraphic : GraphicContainer, IModelRule
    {
        /// <summary>
        /// Holds the master entity; MasterEntity is null while this holder is unset or refers to
        /// something that is not an Entity.
        /// </summary>
        private IObjectHolder m_masterEntityHolder = new ObjectHolder();

        /// <summary>
        /// Raised only by TouchForPersistenceOnly, once per rule evaluation; nothing here lowers
        /// it.
        /// </summary>
        internal int TouchForPersistenceOnlyCount { get; set; }

        /// <summary>
        /// Leaves the master holder unset, so GetInterests yields no interest and MasterEntity is
        /// null.
        /// </summary>
        internal SlaveGraphic() { }

        internal SlaveGraphic(GeometricSpace geometricSpace, Entity masterEntity, int tag) :
            base(geometricSpace)
        {
            m_masterEntityHolder.ObjectReference = masterEntity;
            Tag = tag;
        }

        /// <summary>
        /// Creates a new, empty SlaveGraphic.
        /// </summary>
        /// <returns>A new empty slave graphic</returns>
        internal static SlaveGraphic Create()
        {
            return new SlaveGraphic();
        }

        /// <summary>
        /// Copies symbology from source to target. A SymbologyProxy that the target already has is
        /// never replaced. Only the element class can be overwritten, and only when both have an
        /// ElementHolder.
        /// </summary>
        private void ApplySymbologyToPair(IObjectTracker objectTracker, Entity source, Entity target)
        {
            ElementHolder sourceBdmElementMirror;
            if (objectTracker.TryGetExtendedData(source, out sourceBdmElementMirror))
            {
                ElementHolder targetBdmElementMirror;
                if (objectTracker.TryGetExtendedData(target, out targetBdmElementMirror))
                {
                    targetBdmElementMirror.ElementClass = sourceBdmElementMirror.ElementClass;
                }

                SymbologyProxy targetSymbology;
                if (!objectTracker.TryGetExtendedData(target, out targetSymbology))
                {
                    // The provider keeps this same instance, so filling it after registration is
                    // what the target later sees.
                    ElementSymbology p_symb = new ElementSymbology();
                    objectTracker.SetExtendedData(target, new ElementSymbologyProvider(p_symb));
                    p_symb.SetSymbology(sourceBdmElementMirror);
                }
            }
            else
            {
                SymbologyProxy sourceSymbology;
                if (objectTracker.TryGetExtendedData(source, out sourceSymbology))
                {
                    SymbologyProxy targetSymbology;
                    if (!objectTracker.TryGetExtendedData(target, out targetSymbology))
                    {
                        // The target shares the source's symbology instance.
                        objectTracker.SetExtendedData(target, new ElementSymbologyProvider(sourceSymbology));
                    }
                }
                else
                {
                    SymbologyProxy targetSymbology;
                    if (!objectTracker.TryGetExtendedData(target, out targetSymbology))
                    {
                        objectTracker.SetExtendedData(target, new ElementSymbologyProvider(objectTracker, source));
                    }
                }
            }
        }

        /// <summary>
        /// Order matters: the counter is touched and symbology copied before PersistChanges writes
        /// this graphic. The report is always Success.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
        {
            TouchForPersistenceOnly();
            ApplySymbologyToPair(objectTracker, MasterEntity, this);
            objectTracker.PersistChanges(this);
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
        }

        /// <summary>
        /// At most one interest, matching CanHaveManyInterests = false; none while the master
        /// holder is unset.
        /// </summary>
        IEnumerable<RuleInterestReference> IRule.GetInterests()
        {
            if (m_masterEntityHolder.IsReferenceDefined)
                yield return new RuleInterestReference(m_masterEntityHolder.ObjectReference);
        }

        /// <summary>
        /// Any change to the master counts as impacting this rule.
        /// </summary>
        bool IRule.HasImpact(ObjectChangeInfo changeEvents)
        {
            return true;
        }

        /// <summary>
        /// The only target is this graphic itself, marked Modified.
        /// </summary>
        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
        {
            yield return new RuleImpactOnTarget(ChangeSetElementState.Modified, this, false, false);
        }

        #region IRule Implementation

        internal IObjectHolder MasterEntityHolder
        {
            get { return m_masterEntityHolder; }
            set { m_masterEntityHolder = value; }
        }
        RuleState IRule.RuleState
        {
            get { return RuleState.Activate; }
            // The assigned value is discarded, so the state always reads Active.
            set { /* the only supported state is Active */ }
        }
        bool IRule.CanHaveManyInterests
        {
            get { return false; }
        }
        EvaluationMode IRule.EvaluationMode
        {
            get { return EvaluationMode.OnAnyChangeInInterests; }
        }
        bool IRule.EvaluateOnNew
        {
            get { return false; }
        }
        bool IRule.IsInterestedByPresentationChanges
        {
            get { return false; }
        }
        bool IRule.IsInterestedByChangeForPresentation
        {
            get { return true; }
        }
        bool IRule.EvaluateWhenReadOnly
        {
            get { return false; }
        }
        ISynchronizableRule IRule.AsSynchronizable
        {
            get { return null; }
        }

        /// <summary>
        /// Supplies a target's symbology in one of two ways: a fixed instance, or one built lazily
        /// from the source's ElementHolder.
        /// </summary>
        private class ElementSymbologyProvider : IExtendedDataProvider<SymbologyProxy>
        {
            SymbologyProxy m_symbology;
            IObjectTracker m_objectTracker;
            Entity m_source;

            public ElementSymbologyProvider(SymbologyProxy symbology)
            {
                m_symbology = symbology;
            }
            public ElementSymbologyProvider(IObjectTracker objectTracker, Entity source)
            {
                m_objectTracker = objectTracker;
                m_source = source;
            }

            /// <summary>
            /// Builds once and caches. If the source has no ElementHolder yet, null is returned and
            /// the next call tries again.
            /// </summary>
            public SymbologyProxy GetExtendedData()
            {
                ElementHolder sourceBdmElementMirror;
                if (m_symbology == null && m_source != null && m_objectTracker.TryGetExtendedData(m_source, out sourceBdmElementMirror))
                {
                    ElementSymbology p_symb = new ElementSymbology();
                    m_symbology = p_symb;
                    p_symb.SetSymbology(sourceBdmElementMirror);
                }
                return m_symbology;
            }
        }

        /// <summary>
        /// Only increments the counter; Evaluate calls it before persisting.
        /// </summary>
        internal void TouchForPersistenceOnly()
        {
            TouchForPersistenceOnlyCount++;
        }
        #endregion

        /// <summary>
        /// Value used by business logic to relate a SlaveGraphic to the master Entity
        /// </summary>
        public int Tag
        {
            get;
            internal set;
        }

        /// <summary>
        /// Empty override of the internal abstract guard in GraphicContainer.
        /// </summary>
        internal override void DoNotInheritFromGraphicContainerInAnOutsideAssembly()
        {
        }

        ///<summary>
        /// The master entity of the SlaveGraphic
        /// </summary>
        public Entity MasterEntity => m_masterEntityHolder.ObjectReference as Entity;
    }
}
