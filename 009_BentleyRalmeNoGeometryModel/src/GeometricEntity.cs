/*
 * Holds the shared state of every geometric entity and the deep-copy machinery that moves such
 * entities and their rules between geometric models. An entity keeps its space and status in
 * object holders, takes its name and name set from the entity it represents when derived classes
 * allow it, and builds a dotted qualified name and civil-cell membership by walking its parent and
 * embedding chain. SubstituteGeometryContext copies one entity's geometric rule onto another
 * entity and removes the rules both entities had, leaving the copy to be persisted by Commit.
 * CopyContext expands the chosen roots with extra roots, dependents and rules, then maps
 * source-model singletons to their target counterparts and deep-copies the rest. Callers build
 * either context through its static Create, which may return null, and then call Commit, with
 * CommitPreRequired available first for CopyContext.
 */
using System.Collections.Generic;

using Bentley.GeometryNET;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.TerrainModel.Geometry;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Objects.ObjectSerialization;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>Defines a base class for all geometric entities in a GeometricSpace.</summary>
    public abstract class GeometricEntity : FeaturizedEntity
    {
        #region Constructor

        /// <summary>Constructor.</summary>
        /// <param name="assignNewSyncId">Assigns a new Synchronization ID to this entity.</param>
        protected GeometricEntity(bool assignNewSyncId) : base(assignNewSyncId)
        {
            // Only an entity created with a new synchronization ID switches to the newer
            // driving-rule link. Otherwise UseNewDrivingRuleLink keeps the base class value, and
            // GeometricRule then falls back to searching the affecting rules.
            if (assignNewSyncId)
            {
                UseNewDrivingRuleLink = true;
            }
        }
        #endregion

        /// <summary>
        /// Primary holder for the geometric space. The GeometricSpace getter reads this holder
        /// before the fallback holder.
        /// </summary>
        private IObjectHolder m_geometricSpace = new ObjectHolder();
        /// <summary>
        /// Fallback holder that SetGeometricSpace fills only for a LongSectionSpace whose
        /// HasNoModel is true. The getter reads it only when the primary holder holds null.
        /// </summary>
        private IObjectHolder m_fakeGeometricSpace = new ObjectHolder();

        /// <summary>
        /// Holder for the ObjectStatus. It is exposed through ObjectStatusHolder so code in the
        /// assembly can replace the holder itself, not just the object it refers to.
        /// </summary>
        private IObjectHolder m_objectStatus = new ObjectHolder();
        internal IObjectHolder ObjectStatusHolder
        {
            get { return m_objectStatus; }
            set { m_objectStatus = value; }
        }

        /// <summary>
        /// Lets code in the assembly swap the holder instance. After a swap, GeometricSpace and
        /// SetGeometricSpace work on the new holder.
        /// </summary>
        internal IObjectHolder GeometricSpaceHolder
        {
            get { return m_geometricSpace; }
            set { m_geometricSpace = value; }
        }

        internal IObjectHolder FakeGeometricSpaceHolder
        {
            get
            {
                return m_fakeGeometricSpace;
            }
            set
            {
                m_fakeGeometricSpace = value;
            }
        }

        /// <summary>
        /// Set by IgnoreShiftOnNextPersist and read through IsIgnoreShiftOnNextPersist. No code in
        /// this class resets it to false.
        /// </summary>
        private bool m_ignoreShiftOnNextPersist;
        /// <summary>
        /// When this function is called then next persist will bypass the following logic:
        /// If this entity is a child of a compound geometric component then its geometry
        /// state (position, rotation, etc ...) will be set such that is aligned with its parent
        /// because child objects are persisted in parent's coordinate system.
        /// This function is called when a new entity is created from scratch
        /// and therefore there is no better geometry state to store other than
        /// the one specified.
        /// </summary>
        public void IgnoreShiftOnNextPersist()
        {
            m_ignoreShiftOnNextPersist = true;
        }

        internal bool IsIgnoreShiftOnNextPersist()
        {
            return m_ignoreShiftOnNextPersist;
        }

        /// <summary>
        /// Lookup order is primary holder, then fallback holder, then null. Trace: set a model-less
        /// LongSectionSpace L, then set null. The primary holder now holds null, but the fallback
        /// still holds L, so the getter still returns L.
        /// </summary>
        public GeometricSpace GeometricSpace
        {
            get
            {
                if(m_geometricSpace.ObjectReference != null)
                {
                    return (GeometricSpace)m_geometricSpace.ObjectReference;
                }
                else if(m_fakeGeometricSpace.ObjectReference != null)
                {
                    return (GeometricSpace)m_fakeGeometricSpace.ObjectReference;
                }
                else
                {
                    return null;
                }
            }
            internal set
            {
                SetGeometricSpace(value);
            }
        }

        /// <summary>
        /// A model-less LongSectionSpace is written to both holders. Any other space, including
        /// null, is written only to the primary holder, and the fallback keeps its previous value.
        /// </summary>
        protected virtual void SetGeometricSpace(GeometricSpace geometricSpace)
        {
            LongSectionSpace ls = geometricSpace as LongSectionSpace;
            
            if(ls != null && ls.HasNoModel == true)
            {
                m_fakeGeometricSpace.ObjectReference = geometricSpace;
            }

            m_geometricSpace.ObjectReference = geometricSpace;
        }

        public ObjectStatus ObjectStatus
        {
            // Casts whatever the holder refers to. A null reference gives a null status.
            get { return (ObjectStatus)m_objectStatus.ObjectReference; }
            set { m_objectStatus.ObjectReference = value; }
        }

        public virtual BaseGeometricRule GeometricRule
        {
            get
            {
                // An entity that does not require the civil attribute reports no rule, so
                // IsConstrained is false for it.
                if (RequiresCivilAttribute == false)
                {
                    return null;
                }
                else
                {
                    // On the new link, the rule is DrivingRule cast with as. A driving rule that
                    // is not a BaseGeometricRule therefore also yields null here.
                    if (UseNewDrivingRuleLink == true)
                    {
                        return DrivingRule as BaseGeometricRule;
                    }
                    else
                    {
                        return GetAffectingRule<BaseGeometricRule>();
                    }
                }
            }
        }

        /// <summary>
        /// Derived classes return false to keep their own name and name set instead of those of
        /// RepresentationOf.
        /// </summary>
        protected virtual bool WillInheritNameOfEntityIRepresent
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// True exactly when GetName and GetNamedEntitySet delegate to RepresentationOf. That
        /// requires the inheritance switch to be on and a represented entity to be present.
        /// </summary>
        internal bool IsNamedByInheritence
        {
            get
            {
                if (WillInheritNameOfEntityIRepresent && RepresentationOf != null)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Keeps the entity in the represented entity's name set, so both share one naming scope
        /// while the inheritance applies.
        /// </summary>
        protected override NamedEntitySet GetNamedEntitySet()
        {
            if (WillInheritNameOfEntityIRepresent && RepresentationOf != null)
            {
                return RepresentationOf.NamedEntitySet;
            }
            return base.GetNamedEntitySet();
        }

        /// <summary>
        /// Returns the represented entity's name while inheritance applies. Renaming the
        /// represented entity therefore changes this entity's name too.
        /// </summary>
        protected override string GetName()
        {
            if (WillInheritNameOfEntityIRepresent && RepresentationOf != null)
            {
                return RepresentationOf.Name;
            }
            return base.GetName();
        }

        private GeometryClass m_geometryClass;
        public GeometryClass GeometryClass
        {
            get
            {
                return m_geometryClass;
            }
            set
            {
                m_geometryClass = value;
            }
        }

        /// <summary>
        /// New entities start in the Valid state. Derived classes may override the State property.
        /// </summary>
        private State m_state = State.Valid;
        /// <summary>
        /// Gets or sets the state of the element.
        /// </summary>
        public virtual State State
        {
            get
            {
                return m_state;
            }
            set
            {
                m_state = value;
            }
        }

        /// <summary>
        /// Determines if the entity is rule driven.
        /// </summary>
        public bool IsConstrained
        {
            // Depends entirely on GeometricRule, so it is false both when no rule exists and when
            // RequiresCivilAttribute is false.
            get
            {
                return (GeometricRule != null);
            }
        }

        /// <summary>
        /// Read from the embedding relation. The result is null when there is no such relation or
        /// its parent is not a GeometricComponent.
        /// </summary>
        public GeometricComponent ParentComponent
        {
            get
            {
                if (GeometricComponentRelationEmbedding != null)
                {
                    return GeometricComponentRelationEmbedding.ParentComponent as GeometricComponent;
                }
                return null;
            }
        }

        /// <summary>
        /// By default, equals ParentComponent. Derived classes may override it to return a
        /// different component.
        /// </summary>
        internal virtual GeometricComponent MasterParentComponent
        {
            get
            {
                return ParentComponent;
            }
        }

        /// <summary>
        /// Needs a name plus either a represented entity or a name set, otherwise the result is
        /// null. The prefix comes from the first of ParentComponent, EmbeddingComponent, an entity
        /// ParentForEmbedding, or a component ParentForEmbedding. Example: entity "A" whose parent
        /// component's qualified name is "C" yields "C.A". With no owner found, the bare name is
        /// returned.
        /// </summary>
        public virtual string QualifiedName
        {
            get
            {
                if((RepresentationOf != null || NamedEntitySet != null) && Name != null)
                {
                    if(ParentComponent != null)
                    {
                        return ParentComponent.QualifiedName + "." + Name;
                    }
                    GeometricComponent component = EmbeddingComponent as GeometricComponent;
                    if (component != null)
                    {
                        return component.QualifiedName + "." + Name;
                    }
                    GeometricEntity entity = ParentForEmbedding as GeometricEntity;
                    if (entity != null)
                    {
                        return entity.QualifiedName + "." + Name;
                    }
                    component = ParentForEmbedding as GeometricComponent;
                    if(component != null)
                    {
                        return component.QualifiedName + "." + Name;
                    }
                    return Name;
                }
                return null;
            }
        }

        /// <summary>
        /// Walks up the embedding chain until it reaches a CivilCell. A CivilCell embedding
        /// component is returned directly. A GeometricComponent or an entity ParentForEmbedding
        /// delegates the search to that object. When the embedding component is neither, the search
        /// still falls through to ParentForEmbedding.
        /// </summary>
        public CivilCell EmbeddingCivilCell
        {
            get
            {
                if(IsEmbeddedInComponent)
                {
                    if(EmbeddingComponent != null)
                    {
                        CivilCell civilCell = EmbeddingComponent as CivilCell;
                        if(civilCell != null)
                        {
                            return civilCell;
                        }
                       
                        GeometricComponent geometricComponent = EmbeddingComponent as GeometricComponent;
                        if(geometricComponent != null)
                        {
                            return geometricComponent.EmbeddingCivilCell;
                        }
                    }
                    if(ParentForEmbedding != null)
                    {
                        GeometricEntity geometricEntity = ParentForEmbedding as GeometricEntity;
                        if(geometricEntity != null)
                        {
                            return geometricEntity.EmbeddingCivilCell;
                        }
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Set by SetAsEmbedded or IsEmbeddedValue. It is folded into
        /// IsEmbeddedInSomethingElseThanComponent.
        /// </summary>
        private bool m_isEmbedded = false;

        internal bool IsEmbeddedValue
        {
            get { return m_isEmbedded; }
            set { m_isEmbedded = value; }
        }

        public void SetAsEmbedded()
        {
            IsEmbeddedValue = true;
        }

        /// <summary>
        /// Adds the local flag to the base answer, so SetAsEmbedded makes this property true
        /// whatever the base class reports.
        /// </summary>
        protected override bool IsEmbeddedInSomethingElseThanComponent
        {
            get
            {
                return base.IsEmbeddedInSomethingElseThanComponent || m_isEmbedded == true;
            }
        }

        /// <summary>
        /// Unlike EmbeddingCivilCell, a non-null EmbeddingComponent settles the answer here, and
        /// ParentForEmbedding is consulted only when there is no embedding component. The answer is
        /// true for a CivilCell component or for a GeometricComponent that is itself in a civil
        /// cell.
        /// </summary>
        public bool IsEmbeddedInCivilCell
        {
            get
            {
                if(IsEmbeddedInComponent)
                {
                    if(EmbeddingComponent != null)
                    {
                        GeometricComponent geometricComponent = EmbeddingComponent as GeometricComponent;
                        return (geometricComponent != null && geometricComponent.IsEmbeddedInCivilCell == true || EmbeddingComponent is CivilCell);
                    }
                    else if(ParentForEmbedding != null)
                    {
                        GeometricEntity geometricEntity = ParentForEmbedding as GeometricEntity;
                        if (geometricEntity != null)
                        {
                            return geometricEntity.IsEmbeddedInCivilCell;
                        }
                    }
                }
                return false;
            } 
        }

        /// <summary>
        /// Lazily yields one item per referencing relation. An item is null when the relation's
        /// parent is not a GeometricComponent.
        /// </summary>
        public IEnumerable<GeometricComponent> ReferencingGeometricComponent
        {
            get
            {
                foreach (QualifiedRelationReferencing qr in ComponentRelationReferencing)
                {
                    yield return qr.ParentComponent as GeometricComponent;
                }
            }
        }

        public QualifiedRelationEmbedding GeometricComponentRelationEmbedding
        {
            get
            {
                return ComponentRelationEmbedding;
            }
        }

        /// <summary>
        /// Each concrete entity applies the 3D transform to its own geometry.
        /// </summary>
        public abstract void Transform(DTransform3d transform);

        #region Deep Copy

        /// <summary>
        /// Maps the civil model, its three status categories, the geometric model and every entity
        /// referenced by the source rule to itself. A deep copy of the rule through this connector
        /// therefore keeps pointing at those originals instead of duplicating them. The method
        /// requires the source entity to have a geometric space and a rule.
        /// </summary>
        private static CopyConnector GetRuleCopyConnector(IObjectTracker targetObjectSpace, GeometricEntity sourceEntity)
        {
            ContextMapping contextMapping = new ContextMapping();
            GeometricModel sourceGeomModel = sourceEntity.GeometricSpace.GeometricModel;

            CivilModel civilModel = sourceGeomModel.CivilModel;
            ObjectStatusCategory warningCategory = sourceGeomModel.CivilModel.WarningsCategory;
            ObjectStatusCategory errorCategory = sourceGeomModel.CivilModel.ErrorsCategory;
            ObjectStatusCategory informationCategory = sourceGeomModel.CivilModel.InformationCategory;

            contextMapping.Add(civilModel, civilModel);
            contextMapping.Add(warningCategory, warningCategory);
            contextMapping.Add(errorCategory, errorCategory);
            contextMapping.Add(informationCategory, informationCategory);
            contextMapping.Add(sourceGeomModel, sourceGeomModel);

            foreach (Entity entity in sourceEntity.GeometricRule.ReferencedEntities)
            {
                // Entities already mapped, such as the geometric model or a repeated reference,
                // are skipped so each source appears once in the mapping.
                if (contextMapping.SourceContains(entity))
                    continue;

                contextMapping.Add(entity, entity);
            }

            return new CopyConnector(contextMapping);
        }

        /// <summary>
        /// A function that creates an object inside the target IObjectTracker 
        /// of the the same type of the type argument.
        /// </summary>
        /// <param name="objectTracker">
        /// the target IObjectTracker
        /// </param>
        /// <param name="type">
        /// the type of the instance being created
        /// </param>
        /// <returns>
        /// the created instance in the target IObjectTracker
        /// </returns>
        private static object CreateInstance(IObjectTracker objectTracker, System.Type type)
        {
            // The type must be registered with the tracker's class mapping, otherwise creation
            // fails with an exception.
            TypedLightweightClass ecClass = objectTracker.GetECClass(type);

            if (ecClass == null)
            {
                throw new System.Exception("Type not registered with ObjectSpace/Classmapper.");
            }
            // Every instance created during a deep copy gets a fresh synchronization ID.
            return ecClass.CreateClrInstanceAndAssignNewSyncId();
        }

        /// <summary>
        /// Moves the geometric rule of one entity onto another. The constructor deep-copies the
        /// source rule, deletes the target's existing rule, retargets the copy and deletes the
        /// source rule. Commit then persists the copy.
        /// </summary>
        public class SubstituteGeometryContext
        {
            #region Member Variables

            /// <summary>
            /// Connector built by GetRuleCopyConnector. Referenced entities map to themselves
            /// through it.
            /// </summary>
            CopyConnector m_copyConnector = null;
            /// <summary>
            /// Result of the deep copy. RuleCopy treats it as valid only when it holds exactly one
            /// object.
            /// </summary>
            ICollection<object> m_copiedObjects = null;

            IObjectTracker m_objectTracker;
            GeometricEntity m_sourceEntity;
            GeometricEntity m_targetEntity;
            #endregion            

            #region Helper Functions

            /// <summary>
            /// Removing existing rule won't delete referenced LinearEntity2dInPlan objects in this function
            /// </summary>
            private void RemoveRule(GeometricEntity geomEntity)
            {
                BaseGeometricRule rule = geomEntity.GeometricRule;
                if (rule == null)
                {
                    return;
                }

                if (rule is BaseLinElemHorizontalRule)
                {
                    BaseLinElemHorizontalRule brule = rule as BaseLinElemHorizontalRule;
                    
                    List<LinearEntity2dInPlan> entities = new List<LinearEntity2dInPlan>();
                    
                    ComplexLinElemToLinearEntity2dRule mcrule = rule as ComplexLinElemToLinearEntity2dRule;
                    if (mcrule != null)
                    {
                        // Null entries in the rule's entity list are skipped.
                        foreach (LinearEntity2dInPlan le in mcrule.LinearEntity2dInPlanList)
                        {
                             if (le == null)
                                continue;
                             
                             if (le.IntervalsCount > 0)
                             {
                                foreach (LinearEntity2dInPlan intervalEntity in le.Intervals)
                                {
                                    // Each interval and then its owning entity is set to
                                    // GeometryClass.Normal and collected, so these changes can be
                                    // persisted after the rule.
                                    intervalEntity.GeometryClass = Bentley.RalmeNo.GeometryModel.GeometryClass.Normal;
                                    entities.Add(intervalEntity);
                                }
                             }

                             le.GeometryClass = Bentley.RalmeNo.GeometryModel.GeometryClass.Normal;
                             entities.Add(le);   
                        }
                    }

                    // The entity is pinned before its rule is marked for deletion. The rule is
                    // persisted first, then each collected entity.
                    m_objectTracker.PinObject(geomEntity);
                    m_objectTracker.MarkForDeletion(brule);
                    
                    m_objectTracker.PersistChanges(brule);
                    foreach (LinearEntity2dInPlan le in entities)
                    {
                        m_objectTracker.PersistChanges(le);
                    }
                }
                else if (rule is DTMEntityRule)
                {
                    DTMEntityRule dtmRule = rule as DTMEntityRule;

                    m_objectTracker.MarkForDeletion(dtmRule);

                    m_objectTracker.PersistChanges(dtmRule);
                }
            }

            /// <summary>
            /// Valid only when the deep copy produced exactly one object. The enumerator is reset
            /// and advanced once to read that object, and a non-rule object yields null.
            /// </summary>
            private BaseGeometricRule RuleCopy
            {
                get
                {
                    if (m_copiedObjects.Count != 1)
                    {
                        return null;
                    }
                    System.Collections.Generic.IEnumerator<object> enumerator = m_copiedObjects.GetEnumerator();
                    enumerator.Reset();
                    enumerator.MoveNext();
                    return enumerator.Current as BaseGeometricRule;
                }
            }
            #endregion

            /// <summary>
            /// Order matters here. The target's old rule is deleted before the copy is attached,
            /// and the copy is retargeted from its copied target entity to targetEntity before the
            /// source's own rule is removed. If the copy is not a single rule, neither removal
            /// runs.
            /// </summary>
            private SubstituteGeometryContext(IObjectTracker objectTracker, GeometricEntity sourceEntity, GeometricEntity targetEntity)
            {
                m_objectTracker = objectTracker;
                m_sourceEntity = sourceEntity;
                m_targetEntity = targetEntity;

                m_copyConnector = GetRuleCopyConnector(m_objectTracker, sourceEntity);

                ICollection<object> copyList = new List<object>();
                // Only the rule is copied. Its referenced entities stay shared through the
                // connector.
                copyList.Add(sourceEntity.GeometricRule);
                m_copiedObjects = ObjectImplementationHelper.DeepCopy(m_objectTracker, copyList, m_copyConnector, CreateInstance, null);

                BaseGeometricRule newRule = RuleCopy;
                if (newRule != null)
                {
                    RemoveRule(targetEntity);
                    newRule.ReplaceTargetEntity(newRule.TargetGeometricEntity, targetEntity);
                    RemoveRule(sourceEntity);
                }
            }

            private bool IsValid
            {
                // Same test as RuleCopy, so Create and Commit both depend on the copy being one
                // BaseGeometricRule.
                get { return RuleCopy != null; }
            }

            /// <summary>
            /// Returns null when the source has no rule, or when the copy did not yield exactly one
            /// rule. In that case neither original rule is removed.
            /// </summary>
            public static SubstituteGeometryContext Create(IObjectTracker objectTracker, GeometricEntity sourceEntity, GeometricEntity targetEntity)
            {
                // Checked before construction because GetRuleCopyConnector dereferences the source
                // rule.
                if (sourceEntity.GeometricRule == null)
                {
                    return null;
                }

                SubstituteGeometryContext _object = new SubstituteGeometryContext(objectTracker, sourceEntity, targetEntity);
                if (!_object.IsValid)
                {
                    return null;
                }
                return _object;
            }

            /// <summary>
            /// The copy is persisted twice, first with RuleState.Saved and then with
            /// RuleState.None. The tracker therefore sees both states in sequence. Commit does
            /// nothing when there is no valid copy.
            /// </summary>
            public void Commit()
            {
                if (!IsValid)
                {
                    return;
                }

                RuleCopy.RuleState = RuleState.Saved;
                m_objectTracker.PersistChanges(RuleCopy);

                RuleCopy.RuleState = RuleState.None;
                m_objectTracker.PersistChanges(RuleCopy);
            }
        }

        /// <summary>
        /// Prepare deep copy information that will lead to the creation
        /// of a copy of THIS object into targetGeometricSpace.
        /// </summary>
        public class CopyContext
        {
            #region Member Variables

            /// <summary>
            /// Connector used for the deep copy. GetSourceCopyPairs reads its source-to-copy pairs
            /// after construction.
            /// </summary>
            CopyConnector m_copyConnector = null;
            /// <summary>
            /// Null until a deep copy has run. It stays null when there are no roots or when
            /// intervals are missing, and IsValid tests exactly that.
            /// </summary>
            ICollection<object> m_copiedObject = null;

            IObjectTracker m_objectTracker;
            GeometricModel m_sourceModel;
            GeometricModel m_targetModel;
            /// <summary>
            /// The caller's roots, replaced during construction by the list expanded through
            /// AddAdditionalRoots.
            /// </summary>
            List<GeometricEntity> m_rootEntities;
            /// <summary>
            /// Whether the target model had no 3D space at construction. GetCopyConnector may
            /// create one, and then CommitPreRequired and Commit persist the target model.
            /// </summary>
            bool m_noInitial3dSpace;

            /// <summary>
            /// When true, roots are not expanded through rules, interval-bearing linear entities
            /// and constrained points are left out, and affecting rules are not copied.
            /// </summary>
            bool m_noRule;

            /// <summary>
            /// Optional filter. Entities it vetoes are neither added to the copy list nor accepted
            /// as dependents.
            /// </summary>
            ObjectImplementationHelper.VetoDeepCopyDelegate m_vetoDelegate = null;
            #endregion

            /// <summary>
            /// Fills copiedMapping so references from copied objects to source-model singletons
            /// resolve to the target model's counterparts. These include the civil model, status
            /// categories, plan and 3D spaces, name sets and corridor set. ObjectSettings and
            /// GeometryAspect of copied entities are imported into the target content model and
            /// mapped as well.
            /// </summary>
            private void GetCopyConnector(IObjectTracker targetObjectSpace, GeometricSpace sourceGeometricSpace, GeometricSpace targetGeometricSpace, ICollection<object> copyList, ContextMapping copiedMapping)
            {
                GeometricModel sourceGeomModel = sourceGeometricSpace.GeometricModel;
                GeometricModel targetGeomModel = targetGeometricSpace.GeometricModel;

                CivilModel sourceCivilModel = sourceGeomModel.CivilModel;
                ObjectStatusCategory sourceWarningCategory = sourceGeomModel.CivilModel.WarningsCategory;
                ObjectStatusCategory sourceErrorCategory = sourceGeomModel.CivilModel.ErrorsCategory;
                ObjectStatusCategory sourceInformationCategory = sourceGeomModel.CivilModel.InformationCategory;

                PlanSpace sourcePlanSpace = sourceGeomModel.PlanSpace;
                ThreeDSpace source3DSpace = sourceGeomModel.ThreeDSpace;
                SurfaceEntity sourceDefaultDtmEntity = null;
                if (source3DSpace != null)
                {
                    sourceDefaultDtmEntity = source3DSpace.DefaultDTMEntity;
                }
                LinearEntityNameSet sourceLeNameSet = sourceGeomModel.LinearEntityNameSet;
                PointEntityNameSet sourcePeNameSet = sourceGeomModel.PointEntityNameSet;
                SurfaceEntityNameSet sourceSeNameSet = sourceGeomModel.SurfaceEntityNameSet;
                Bentley.RalmeNo.GeometryModel.RoadwayDesigner.CorridorSet sourceCorridorSet = sourceGeomModel.CorridorSet;

                CivilModel targetCivilModel = targetGeomModel.CivilModel;
                ObjectStatusCategory targetWarningCategory = targetGeomModel.CivilModel.WarningsCategory;
                ObjectStatusCategory targetErrorCategory = targetGeomModel.CivilModel.ErrorsCategory;
                ObjectStatusCategory targetInformationCategory = targetGeomModel.CivilModel.InformationCategory;

                PlanSpace targetPlanSpace = targetGeomModel.PlanSpace;
                ThreeDSpace target3DSpace = targetGeomModel.ThreeDSpace;
                // The target's default DTM entity is read before any 3D space is created. A target
                // without a 3D space therefore leaves this null.
                SurfaceEntity targetDefaultDtmEntity = null;
                if (target3DSpace != null)
                {
                    targetDefaultDtmEntity = target3DSpace.DefaultDTMEntity;
                }
                LinearEntityNameSet targetLeNameSet = targetGeomModel.LinearEntityNameSet;
                PointEntityNameSet targetPeNameSet = targetGeomModel.PointEntityNameSet;
                SurfaceEntityNameSet targetSeNameSet = targetGeomModel.SurfaceEntityNameSet;
                Bentley.RalmeNo.GeometryModel.RoadwayDesigner.CorridorSet targetCorridorSet = targetGeomModel.CorridorSet;

                // When the source has a 3D space, the target gets one if missing, and the source
                // 3D space maps to it. The default DTM entities are mapped only when both sides
                // already had one, so a newly created target 3D space leaves the source default
                // unmapped.
                if (source3DSpace != null)
                {
                    targetGeomModel.CreateThreeDSpaceIfNotExist();

                    copiedMapping.Add(source3DSpace, targetGeomModel.ThreeDSpace);
                    if (sourceDefaultDtmEntity != null && targetDefaultDtmEntity != null)
                    {
                        copiedMapping.Add(sourceDefaultDtmEntity, targetDefaultDtmEntity);
                    }
                }

                copiedMapping.Add(sourceCivilModel, targetCivilModel);

                // Plan and 3D spaces are mapped on their own lines. Any other space type, such as
                // a long-section space, maps the source space straight to the target space.
                if (sourceGeometricSpace.GeometricSpaceType != GeometricSpaceType.PlanSpace && sourceGeometricSpace.GeometricSpaceType != GeometricSpaceType.ThreeDSpace)
                {
                    copiedMapping.Add(sourceGeometricSpace, targetGeometricSpace);
                }

                copiedMapping.Add(sourcePlanSpace, targetPlanSpace);
                copiedMapping.Add(sourceWarningCategory, targetWarningCategory);
                copiedMapping.Add(sourceErrorCategory, targetErrorCategory);
                copiedMapping.Add(sourceInformationCategory, targetInformationCategory);
                copiedMapping.Add(sourceGeomModel, targetGeomModel);
                copiedMapping.Add(sourceLeNameSet, targetLeNameSet);
                copiedMapping.Add(sourcePeNameSet, targetPeNameSet);
                copiedMapping.Add(sourceSeNameSet, targetSeNameSet);
                copiedMapping.Add(sourceGeomModel.GeometricComponentNameSet, targetGeomModel.GeometricComponentNameSet);
                copiedMapping.Add(sourceCorridorSet, targetCorridorSet);

                // Gets the target's content management model, creating it if needed, to receive
                // imported settings and aspects.
                ContentManagementModel.ContentManagementModel targetContentManagementModel = targetCivilModel.GetOrCreateDataSetModel<ContentManagementModel.ContentManagementModel>(targetObjectSpace, ContentManagementModel.ContentManagementModel.GetFactory(), true);

                foreach (object copyListEntity in copyList)
                {
                    FeaturizedEntity featurizedEntity = copyListEntity as FeaturizedEntity;

                    if (featurizedEntity != null)
                    {
                        // Imported once per distinct ObjectSettings. A second entity sharing the
                        // same settings finds the mapping already present and reuses it.
                        if (featurizedEntity.ObjectSettings != null && copiedMapping.GetEquivalent(featurizedEntity.ObjectSettings) == null)
                        {
                            ObjectSettings newObjectSettings = ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, targetContentManagementModel,  targetObjectSpace, featurizedEntity.ObjectSettings);
                            // Add the newly copied ObjectSettings object to the copied mapping so we can substitute any references.
                            copiedMapping.Add(featurizedEntity.ObjectSettings, newObjectSettings);
                        }

                        // Same one-import-per-source rule as for ObjectSettings, applied to
                        // GeometryAspect.
                        if (featurizedEntity.GeometryAspect != null && copiedMapping.GetEquivalent(featurizedEntity.GeometryAspect) == null)
                        {
                            GeometryAspect newGeometryAspect = ContentManagementModel.ContentManagementModel.AddGeometryAspectFromLibrary(targetObjectSpace, targetContentManagementModel, featurizedEntity.GeometryAspect);
                            // Add the newly copied GeometryAspect object to the copied mapping so we can substitute any references.
                            copiedMapping.Add(featurizedEntity.GeometryAspect, newGeometryAspect);
                        }


                        NamedEntity namedEntity = featurizedEntity;
                        // A named entity whose name set is neither mapped yet nor itself being
                        // copied is pointed at the target set of the same kind. Copies then
                        // register their names in the target model. A set of any other kind gets
                        // no mapping here.
                        if (namedEntity != null && namedEntity.IsNamed == true &&
                            copiedMapping.SourceContains(namedEntity.NamedEntitySet) == false &&
                            copyList.Contains(namedEntity.NamedEntitySet) == false)
                        {
                            LinearEntityNameSet leSet = namedEntity.NamedEntitySet as LinearEntityNameSet;
                            if (leSet != null)
                            {
                                copiedMapping.Add(leSet, targetLeNameSet);
                            }
                            PointEntityNameSet peSet = namedEntity.NamedEntitySet as PointEntityNameSet;
                            if (peSet != null)
                            {
                                copiedMapping.Add(peSet, targetPeNameSet);
                            }
                            SurfaceEntityNameSet seSet = namedEntity.NamedEntitySet as SurfaceEntityNameSet;
                            if (seSet != null)
                            {
                                copiedMapping.Add(seSet, targetSeNameSet);
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Get the connector that maps one entity from the source GeomSpace to the target
            /// </summary>
            /// <param name="targetObjectSpace">the object space that the copied entity will be persisted into.</param>
            /// <param name="sourceSpace">the GeomSpace of the model holding the entity to be copied.</param>
            /// <param name="targetSpace">the model that the copy will persist into.</param>
            /// <param name="rootEntities">the entities that you want to have end up in the target GeomSpace.</param>
            /// <param name="copyList">the complete list of entities that need to be copied including the root ones.</param>
            /// <returns>A CopyConnector object ready to create the desired copy.</returns>
            private CopyConnector GetCopyConnector(IObjectTracker targetObjectSpace, GeometricSpace sourceSpace, GeometricSpace targetSpace, List<GeometricEntity> rootEntities, ICollection<object> copyList)
            {
                // Builds the model-to-model mapping first, then adds context elements mapped to
                // themselves. Entities referenced by root rules but not copied are therefore
                // shared by the copies.
                ContextMapping contextMapping = new ContextMapping();

                GetCopyConnector(targetObjectSpace, sourceSpace, targetSpace, copyList, contextMapping);
                foreach (GeometricEntity geomEntity in GetContextElements(rootEntities, copyList))
                {
                    contextMapping.Add(geomEntity, geomEntity);
                }

                CopyConnector copyConnector = new CopyConnector(contextMapping);
                // Registers reverse default deep-copy processing for the relation with this name
                // on the connector.
                copyConnector.AddRelationAsReverseDefaultDeepCopyProcessing("StationingEquation__StationEquationRule");

                return copyConnector;
            }

            /// <summary>
            /// True only after the deep copy has run.
            /// </summary>
            protected bool IsValid
            {
                get { return m_copiedObject != null; }
            }

            /// <summary>
            /// Calls the overridden version that doesn't do any filtering.
            /// </summary>
            public static CopyContext Create(IObjectTracker objectTracker, GeometricSpace sourceSpace, GeometricSpace targetSpace, List<GeometricEntity> rootEntities, bool noRule)
            {
                CopyContext _object = new CopyContext(objectTracker, sourceSpace, targetSpace, rootEntities, noRule, null);
                if (!_object.IsValid)
                {
                    return null;
                }
                return _object;
            }

            /// <summary>
            /// Same as the other overload but passes the veto filter through to dependent
            /// selection, copy-list building and the deep copy.
            /// </summary>
            public static CopyContext Create(IObjectTracker objectTracker, GeometricSpace sourceSpace, GeometricSpace targetSpace, List<GeometricEntity> rootEntities, bool noRule, ObjectImplementationHelper.VetoDeepCopyDelegate vetoDelegate)
            {
                CopyContext _object = new CopyContext(objectTracker, sourceSpace, targetSpace, rootEntities, noRule, vetoDelegate);
                if (!_object.IsValid)
                {
                    return null;
                }
                return _object;
            }

            /// <summary>
            /// Pipeline: check all roots share one model, expand the roots, build the copy list,
            /// collect dependents, stop early if intervals are missing, add the dependents, build
            /// the connector and deep copy. An early stop leaves m_copiedObject null.
            /// </summary>
            protected CopyContext(IObjectTracker objectTracker, GeometricSpace sourceSpace, GeometricSpace targetSpace,
                List<GeometricEntity> rootEntities, bool noRule, ObjectImplementationHelper.VetoDeepCopyDelegate vetoDelegate)
            {
                m_objectTracker = objectTracker;
                m_sourceModel = sourceSpace.GeometricModel;
                m_targetModel = targetSpace.GeometricModel;
                m_rootEntities = rootEntities;
                // Recorded before GetCopyConnector can create a 3D space in the target, so the
                // commit methods can tell whether one was added.
                m_noInitial3dSpace = (m_targetModel.ThreeDSpace == null ? true : false);

                m_noRule = noRule;

                m_vetoDelegate = vetoDelegate;

                // With nothing to copy, the context stays invalid and Create returns null.
                if (m_rootEntities == null || m_rootEntities.Count == 0)
                {
                    return;
                }

                // Raised through ThrowingPolicy.Apply. CheckEntitiesToCopy compares each root's
                // geometric model with the first root's.
                if (CheckEntitiesToCopy(m_rootEntities) == false)
                {
                    throw Bentley.Exceptions.ThrowingPolicy.Apply(new System.ArgumentException("Entities to copy must be from the same model"));
                }

                // With rules enabled, roots grow to include base entities, active 3D entities and
                // the rules' additional roots. Example: an interval root is replaced by its base
                // linear entity.
                m_rootEntities = AddAdditionalRoots(m_rootEntities, m_noRule);

                ICollection<object> copyList = CreateInitialCopyList(m_rootEntities, m_noRule, m_vetoDelegate);

                // Dependents are gathered from the expanded roots, filtered by
                // AcceptDependentEntity.
                ICollection<Entity> dependentList = DependencyAnalyzer.GetDependentsFromRootListForCopyElement(m_rootEntities, new Entity.AcceptDependentEntityDelegate(AcceptDependentEntity));

                // With rules enabled, every interval of a base linear-entity root must be among
                // the dependents, otherwise the copy is abandoned.
                if (m_noRule == false && AreAllIntervalsDefined(m_rootEntities, dependentList) == false)
                {
                    return;
                }

                AddDependentsToList(copyList, dependentList, m_noRule, m_vetoDelegate);

                m_copyConnector = GetCopyConnector(m_objectTracker, sourceSpace, targetSpace, m_rootEntities, copyList);

                // The veto filter is also passed to the deep copy.
                m_copiedObject = ObjectImplementationHelper.DeepCopy(m_objectTracker, copyList, m_copyConnector, CreateInstance, m_vetoDelegate);
            }

            /// <summary>
            /// Persists the target model only when it had no 3D space at construction and has one
            /// now. Commit runs the same check again.
            /// </summary>
            public void CommitPreRequired()
            {
                if (!IsValid)
                {
                    return;
                }

                if (m_noInitial3dSpace == true && m_targetModel.ThreeDSpace != null)
                {
                    m_objectTracker.PersistChanges(m_targetModel);
                }
            }

            public void Commit()
            {
                if (!IsValid)
                {
                    return;
                }

                if (m_noInitial3dSpace == true && m_targetModel.ThreeDSpace != null)
                {
                    m_objectTracker.PersistChanges(m_targetModel);
                }

                // Geometric entities are persisted in a first pass, and all other copied objects,
                // such as rules, settings rules and station equations, in a second pass.
                foreach (object o in m_copiedObject)
                {
                    if (o is GeometricEntity)
                    {
                        m_objectTracker.PersistChanges(o);
                    }
                }

                foreach (object o in m_copiedObject)
                {
                    if (!(o is GeometricEntity))
                    {
                        m_objectTracker.PersistChanges(o);
                    }
                }
            }

            /// <summary>
            /// Yields only pairs where both the source object and its copy are GeometricEntity
            /// instances, lazily from the connector.
            /// </summary>
            public System.Collections.Generic.IEnumerable<System.Collections.Generic.KeyValuePair<GeometricEntity, GeometricEntity>> GetSourceCopyPairs()
            {
                foreach (System.Collections.Generic.KeyValuePair<object, object> kp in m_copyConnector.SourceCopyPairs)
                {
                    GeometricEntity sourceEntity = kp.Key as GeometricEntity;
                    GeometricEntity targetEntity = kp.Value as GeometricEntity;
                    if (sourceEntity != null && targetEntity != null)
                    {
                        yield return new System.Collections.Generic.KeyValuePair<GeometricEntity, GeometricEntity>(sourceEntity, targetEntity);
                    }
                }
            }

            /// <summary>
            /// Vetoed dependents are rejected first. A dependent reached from a
            /// LinearEntity2dInPlan is accepted only through the listed rule kinds, or as a
            /// constrained point through a constrained-point owner rule. A dependent reached from
            /// any other source is accepted.
            /// </summary>
            private bool AcceptDependentEntity(Entity source, Entity dependent, IRule rule)
            {
                bool returnValue = false;

                if (m_vetoDelegate != null && m_vetoDelegate(dependent))
                    return returnValue;

                if (source is LinearEntity2dInPlan)
                {
                    returnValue = rule is ComplexLinElemToLinearEntity2dRule ||
                        rule is IntervalDefinitionRule ||
                        rule is StationingEntityToLinearEntity2dInPlanRule ||
                        rule is LongSectionSpace ||
                        rule is SuperElevationSpace ||
                        (dependent is ConstrainedPointEntity2d && rule is BaseConstrainedPointOwnerRule) ||
                        rule is Active3dRule;
                }
                else
                {
                    returnValue = true;
                }

                return returnValue;
            }
        }

        /// <summary>
        /// Collects entities referenced by each root's rule and by that rule's embedded rule that
        /// are neither roots nor in the copy list. The keyed collection prevents repeats, and these
        /// entities are later mapped to themselves rather than copied.
        /// </summary>
        private static ICollection<GeometricEntity> GetContextElements(ICollection<GeometricEntity> entitiesToCopy, ICollection<object> copyList)
        {
            ICollection<GeometricEntity> result = new KeyedCollection<GeometricEntity>();
            foreach (GeometricEntity ge in entitiesToCopy)
            {
                BaseGeometricRule rule = ge.GeometricRule;
                if (rule != null)
                {
                    foreach (GeometricEntity otherEntity in rule.ReferencedGeometricEntities)
                    {
                        if (!result.Contains(otherEntity) && !entitiesToCopy.Contains(otherEntity) && !copyList.Contains(otherEntity))
                        {
                            result.Add(otherEntity);
                        }
                    }
                    if (rule.EmbeddedRule != null)
                    {
                        BaseGeometricRule embeddedRule = rule.EmbeddedRule;
                        if (embeddedRule != null)
                        {
                            foreach (GeometricEntity embededEntity in embeddedRule.ReferencedGeometricEntities)
                            {
                                if (!result.Contains(embededEntity) && !entitiesToCopy.Contains(embededEntity) && !copyList.Contains(embededEntity))
                                {
                                    result.Add(embededEntity);
                                }
                            }
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns a new list so the caller's root list is left unchanged.
        /// </summary>
        private static List<GeometricEntity> AddAdditionalRoots(List<GeometricEntity> initialRoots, bool noRule)
        {
            List<GeometricEntity> rootEntities = new List<GeometricEntity>();
            AddAdditionalRoots(rootEntities, initialRoots, noRule);

            return rootEntities;
        }

        /// <summary>
        /// For a plan entity generated from 3D, its active 3D entity is also added. With rules
        /// enabled, a LinearEntity2d is replaced by its base entity, one level up, before being
        /// added. Otherwise the entity itself is added.
        /// </summary>
        private static void AddAdditionalRoots(ICollection<GeometricEntity> rootEntities, IEnumerable<GeometricEntity> roots, bool noRule)
        {
            foreach (GeometricEntity entityToCopy in roots)
            {
                LinearEntity2dInPlan entityToCopy2d = entityToCopy as LinearEntity2dInPlan;
                if (entityToCopy2d != null && entityToCopy2d.IsGeneratedFrom3d == true)
                {
                    AddAdditionalRoots(rootEntities, entityToCopy2d.ActiveLinearEntity3d, noRule);
                }

                LinearEntity2d le2d = entityToCopy as LinearEntity2d;
                if (le2d != null && noRule == false)
                {
                    if (le2d.BaseLinearEntity2d != null)
                    {
                        le2d = le2d.BaseLinearEntity2d;
                    }

                    AddAdditionalRoots(rootEntities, le2d, noRule);
                    continue;
                }

                AddAdditionalRoots(rootEntities, entityToCopy, noRule);
            }
        }

        /// <summary>
        /// Doubles as the recursion guard. An entity already in the list returns immediately, so
        /// cycles among additional roots terminate.
        /// </summary>
        private static void AddAdditionalRoots(ICollection<GeometricEntity> copyList, GeometricEntity entity, bool noRule)
        {
            if (!copyList.Contains(entity))
            {
                copyList.Add(entity);
            }
            else
            {
                return;
            }

            // With rules disabled, the rule's additional roots are not followed.
            if (noRule)
                return;

            BaseGeometricRule rule = entity.GeometricRule;

            if (rule != null)
            {
                AddAdditionalRoots(copyList, rule.GetAdditionalRoots(), noRule);
            }
        }

        /// <summary>
        /// Only base linear entities, those without their own base, are checked. A base entity with
        /// no intervals passes, and one interval missing from the dependents fails the whole copy.
        /// </summary>
        private static bool AreAllIntervalsDefined(List<GeometricEntity> rootEntities, ICollection<Entity> dependentList)
        {
            foreach (GeometricEntity e in rootEntities)
            {
                LinearEntity2d le2d = e as LinearEntity2d;
                if (le2d != null && le2d.BaseLinearEntity2d == null)
                {
                    foreach (LinearEntity2d interval in le2d.Intervals)
                    {
                        if (!dependentList.Contains(interval))
                        {
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Each dependent goes through the same filtering and rule collection as a root.
        /// </summary>
        private static void AddDependentsToList(ICollection<object> copyList, ICollection<Entity> dependentList, bool noRule, ObjectImplementationHelper.VetoDeepCopyDelegate vetoDelegate)
        {

            foreach (Entity dependent in dependentList)
            {
                AddEntityToCopyList(dependent, copyList, noRule, vetoDelegate);
            }
        }

        /// <summary>
        /// An empty list passes. Every root must have a geometric space, and its model must be the
        /// same object as the first root's.
        /// </summary>
        private static bool CheckEntitiesToCopy(List<GeometricEntity> rootEntities)
        {
            GeometricModel geomModel = null;
            foreach (GeometricEntity entityToCopy in rootEntities)
            {
                if (geomModel == null)
                {
                    geomModel = entityToCopy.GeometricSpace.GeometricModel;
                }
                else if (geomModel != entityToCopy.GeometricSpace.GeometricModel)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// With rules disabled, linear entities that have intervals and constrained points are
        /// dropped before anything else. Vetoed entities are dropped next. A kept entity brings its
        /// direct settings rule, its station rule and equations, and the rule held by an equation.
        /// With rules enabled, its affecting rules are added too.
        /// </summary>
        private static void AddEntityToCopyList(Entity entity, ICollection<object> copyList, bool noRule, ObjectImplementationHelper.VetoDeepCopyDelegate vetoDelegate)
        {
            if (noRule)
            {
                LinearEntity2d le2d = entity as LinearEntity2d;
                if (le2d != null && le2d.IntervalsCount > 0)
                {
                    return;
                }
                if (entity is ConstrainedPointEntity2d)
                {
                    return;
                }
            }

            if (vetoDelegate != null && vetoDelegate(entity))
            {
                return;
            }

            // Copy lists are keyed collections, so the Contains checks keep each object to one
            // entry.
            if (!copyList.Contains(entity))
            {
                copyList.Add(entity);
            }

            FeaturizedEntity featurizedEntity = entity as FeaturizedEntity;
            if (featurizedEntity != null)
            {
                ObjectSettingsRule objectSettingsRule = featurizedEntity.ObjectSettingsRuleDirect;
                if (objectSettingsRule != null)
                {
                    if (!copyList.Contains(objectSettingsRule))
                    {
                        copyList.Add(objectSettingsRule);
                    }
                }
            }

            StationingEntity station = entity as StationingEntity;
            if (station != null)
            {
                if (!copyList.Contains(station.StationRule))
                {
                    copyList.Add(station.StationRule);
                }

                // Each equation is added recursively, so it is subject to the veto filter and
                // brings its own rule holder's reference.
                foreach (object equation in station.StationEquationList)
                {
                    AddEntityToCopyList((StationEquation)equation, copyList, noRule, vetoDelegate);
                }
            }

            StationEquation stationEquation = entity as StationEquation;
            if (stationEquation != null)
            {
                if (!copyList.Contains(stationEquation.StationEquationRuleHolder.ObjectReference))
                {
                    copyList.Add(stationEquation.StationEquationRuleHolder.ObjectReference);
                }
            }

            // With rules disabled, affecting rules are not collected.
            if (noRule)
                return;

            foreach (IRule rule in entity.AllAffectingRules)
            {
                EnhancedRule enhancedRule = rule as EnhancedRule;
                // Non-enhanced rules are kept. Enhanced rules are kept only when no mandatory
                // reference is unresolved or null, and corridor rules are always left out.
                if (enhancedRule == null || enhancedRule.HasMandatoryReferenceUnresolvedOrNull == false)
                {
                    if (!(rule is Bentley.RalmeNo.GeometryModel.RoadwayDesigner.CorridorRule))
                    {
                        if (!copyList.Contains(rule))
                        {
                            copyList.Add(rule);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Starts the copy list with each root and the objects AddEntityToCopyList attaches to it.
        /// Dependents are added later by AddDependentsToList.
        /// </summary>
        private static KeyedCollection<object> CreateInitialCopyList(List<GeometricEntity> rootEntities, bool noRule, ObjectImplementationHelper.VetoDeepCopyDelegate vetoDelegate)
        {
            KeyedCollection<object> copyList = new KeyedCollection<object>();
            foreach (GeometricEntity entity in rootEntities)
            {
                AddEntityToCopyList(entity, copyList, noRule, vetoDelegate);
            }

            return copyList;
        }

        #endregion
    }
}
