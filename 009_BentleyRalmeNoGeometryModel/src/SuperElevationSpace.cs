/*
 * Defines a two-dimensional superelevation space tied to a plan linear entity, a named set for its
 * lane entities, and a rule controller for DTM pond analysis. The space creates point entities
 * through small factory classes that add each new entity to the space. A nested copy context
 * gathers the space's entities, their rules and their dependents, builds a source-to-target
 * mapping, deep-copies them, rewires rule references onto the copies, and persists the results
 * when committed. As an `IModelRule` the space watches its linear definition and reverses its own
 * linear entities whenever the definition's reverse status changes. The controller holds editable
 * and passive entries and rebuilds a `DTMPondAnalysisRule` from them.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.GeometryNET;
    using Bentley.TerrainModelNET;
    using Bentley.RalmeNo;
    using Bentley.RalmeNo.DomainModel;
    using Bentley.RalmeNo.Geometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.ContentManagementModel;
    using Bentley.RalmeNo.GeometryModel.SuperElevation;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    #region GeometricSpace

    /// <summary>
    /// A geometric space that is also a model rule, so one object holds superelevation entities and
    /// reacts to changes on the plan line it is attached to.
    /// </summary>
    public class SuperElevationSpace : TwoDSpace, IModelRule
    {
        /// <summary>
        /// These internal properties expose the holder objects themselves; the typed
        /// `LinearDefinition` and `SuperElevationLaneEntityNameSet` getters below cast
        /// `ObjectReference` from the same holders.
        /// </summary>
        internal IObjectHolder SuperElevationLaneEntityNameSetHolder { get => m_superElevationLaneEntityNameSet; set => m_superElevationLaneEntityNameSet = value; }
        internal IObjectHolder PointEntityNameSetHolder { get => m_pointElement2dSet; set => m_pointElement2dSet = value; }
        internal IObjectHolder LinearEntityHolder { get => m_linearElement; set => m_linearElement = value; }

        /// <summary>
        /// The holders are created at field initialisation, so every constructor, including the
        /// private parameterless one, starts with non-null holders whose references may still be
        /// unset.
        /// </summary>
        private IObjectHolder m_linearElement = new ObjectHolder();
        private IObjectHolder m_superElevationLaneEntityNameSet = new ObjectHolder();
        private IObjectHolder m_pointElement2dSet = new ObjectHolder();

        /// <summary>
        /// Returns the corresponding <seealso cref="IPointEntity2dFactory"/>.
        /// </summary>
        /// <returns>IPointEntity2dFactory</returns>
        public override IPointEntity2dFactory GetPointEntity2dFactory()
        {
            // Each call returns a new factory bound to this space; points created through it are
            // added to this space.
            return new PointEntity2dFactory(this);
        }

        /// <summary>
        /// Returns the corresponding <seealso cref="IConstrainedPointEntity2dFactory"/>.
        /// </summary>
        /// <returns>IConstrainedPointEntity2dFactory</returns>
        public override IConstrainedPointEntity2dFactory GetConstrainedPointEntity2dFactory()
        {
            return new ConstrainedPointEntity2dFactory(this);
        }

        /// <summary>
        /// Returns the corresponding <seealso cref="ILinearEntity2dFactory"/>.
        /// </summary>
        /// <returns>ILinearEntity2dFactory</returns>
        public override ILinearEntity2dFactory GetLinearEntity2dFactory()
        {
            // This space supplies no linear entity factory, so callers receive null and must
            // handle that case.
            return null;
        }

        /// <summary>
        /// Performs the whole copy inside its constructor: it collects the root entities, their
        /// rules and their dependents, maps context objects, deep-copies, and redirects rule
        /// references. `Commit` then persists the copies, and `TargetSpace` returns the copied
        /// space.
        /// </summary>
        private class CopyContext
        {
            /// <summary>
            /// Maps each source object to its copy. The constructor uses it to rewire rule
            /// references, and `TargetSpace` uses it to find the copied space.
            /// </summary>
            private CopyConnector m_copyConnector;
            /// <summary>
            /// The result of the deep copy; `Commit` persists each element of it.
            /// </summary>
            private ICollection<object> m_copiedObject;

            private IObjectTracker m_objectTracker;
            /// <summary>
            /// A snapshot of the space's geometric entities taken when the context is built, so
            /// later changes to the space do not alter what is copied.
            /// </summary>
            private List<GeometricEntity> m_rootEntities;
            private SuperElevationSpace m_sectionToCopy;

            /// <summary>
            /// Adds each root entity together with every rule affecting it, then adds the space
            /// itself, so the space is copied along with its contents.
            /// </summary>
            private KeyedCollection<object> CreateInitialCopyList(List<GeometricEntity> rootEntities)
            {
                KeyedCollection<object> copyList = new KeyedCollection<object>();
                foreach (GeometricEntity entity in rootEntities)
                {
                    AddEntityToCopyList(entity, copyList);
                }

                ((ICollection<object>)copyList).Add(this.m_sectionToCopy);
                return copyList;
            }

            /// <summary>
            /// A rule is added even when its entity was already in the list; the `Contains` checks
            /// keep entities and rules that are shared by several roots from appearing twice.
            /// </summary>
            private static void AddEntityToCopyList(Entity entity, ICollection<object> copyList)
            {
                if (!copyList.Contains(entity))
                {
                    copyList.Add(entity);
                }

                foreach (IRule rule in entity.AllAffectingRules)
                {
                    if (!copyList.Contains(rule))
                    {
                        copyList.Add(rule);
                    }
                }
            }

            /// <summary>
            /// Dependents go through the same helper as the roots, so their affecting rules are
            /// copied as well.
            /// </summary>
            private static void AddDependentsToList(ICollection<object> copyList, ICollection<Entity> dependentList)
            {
                foreach (Entity containedEntity in dependentList)
                {
                    AddEntityToCopyList(containedEntity, copyList);
                }
            }

            /// <summary>
            /// Builds the mapping for objects that are referenced by the copy rather than copied.
            /// Source and destination are both read from the space's own linear definition, so each
            /// model-level pair (civil model, status categories, plan and 3D spaces, name sets,
            /// corridor set) maps an object to itself.
            /// </summary>
            private ContextMapping GetCopyConnector(IObjectTracker targetObjectSpace, ICollection<object> copyList)
            {
                ContextMapping contextMapping = new ContextMapping();
                GeometricModel srcGeometricModel = this.m_sectionToCopy.LinearDefinition.GeometricSpace.GeometricModel;
                GeometricModel dstGeometricModel = this.m_sectionToCopy.LinearDefinition.GeometricSpace.GeometricModel;

                CivilModel srcCivilModel = srcGeometricModel.CivilModel;
                ObjectStatusCategory srcWarningCategory = srcGeometricModel.CivilModel.WarningsCategory;
                ObjectStatusCategory srcErrorCategory = srcGeometricModel.CivilModel.ErrorsCategory;
                ObjectStatusCategory srcInformationCategory = srcGeometricModel.CivilModel.InformationCategory;
                PlanSpace srcPlanSpace = srcGeometricModel.PlanSpace;
                GeometricSpace srcThreeDSpace = srcGeometricModel.ThreeDSpace;
                NamedEntitySet srcLinearEntityNameSet = srcGeometricModel.LinearEntityNameSet;
                NamedEntitySet srcPointEntityNameSet = srcGeometricModel.PointEntityNameSet;
                NamedEntitySet srcSurfaceEntityNameSet = srcGeometricModel.SurfaceEntityNameSet;
                RoadwayDesigner.CorridorSet srcCorridorSet = srcGeometricModel.CorridorSet;

                CivilModel dstCivilModel = dstGeometricModel.CivilModel;
                ObjectStatusCategory dstWarningCategory = dstGeometricModel.CivilModel.WarningsCategory;
                ObjectStatusCategory dstErrorCategory = dstGeometricModel.CivilModel.ErrorsCategory;
                ObjectStatusCategory dstInformationCategory = dstGeometricModel.CivilModel.InformationCategory;
                PlanSpace dstPlanSpace = dstGeometricModel.PlanSpace;
                GeometricSpace dstThreeDSpace = dstGeometricModel.ThreeDSpace;
                NamedEntitySet dstLinearEntityNameSet = dstGeometricModel.LinearEntityNameSet;
                NamedEntitySet dstPointEntityNameSet = dstGeometricModel.PointEntityNameSet;
                NamedEntitySet dstSurfaceEntityNameSet = dstGeometricModel.SurfaceEntityNameSet;
                RoadwayDesigner.CorridorSet dstCorridorSet = dstGeometricModel.CorridorSet;

                // The 3D space is mapped only when the source model has one; the destination is
                // asked to create its own first so that a target exists for the pair.
                if (srcThreeDSpace != null)
                {
                    dstGeometricModel.CreateThreeDSpaceIfNotExist();
                    contextMapping.Add(srcThreeDSpace, dstGeometricModel.ThreeDSpace);
                }

                contextMapping.Add(srcCivilModel, dstCivilModel);
                contextMapping.Add(srcWarningCategory, dstWarningCategory);
                contextMapping.Add(srcErrorCategory, dstErrorCategory);
                contextMapping.Add(srcInformationCategory, dstInformationCategory);

                contextMapping.Add(srcGeometricModel, dstGeometricModel);
                contextMapping.Add(srcPlanSpace, dstPlanSpace);
                contextMapping.Add(srcLinearEntityNameSet, dstLinearEntityNameSet);
                contextMapping.Add(srcPointEntityNameSet, dstPointEntityNameSet);
                contextMapping.Add(srcSurfaceEntityNameSet, dstSurfaceEntityNameSet);
                contextMapping.Add(srcGeometricModel.GeometricComponentNameSet, dstGeometricModel.GeometricComponentNameSet);
                contextMapping.Add(srcCorridorSet, dstCorridorSet);

                // The content management data set is fetched or created in the target tracker
                // because the object settings cloned below are added to it.
                Bentley.RalmeNo.ContentManagementModel.ContentManagementModel dstContentManagementModel = dstCivilModel.GetOrCreateDataSetModel<Bentley.RalmeNo.ContentManagementModel.ContentManagementModel>(targetObjectSpace, Bentley.RalmeNo.ContentManagementModel.ContentManagementModel.GetFactory(), true);

                // For each featurized object being copied, its object settings are cloned from the
                // library into the target once. The `GetEquivalent` check means settings shared by
                // several entities map to a single clone.
                foreach (object objectToCopy in copyList)
                {
                    if (objectToCopy is FeaturizedEntity featurizedEntity)
                    {
                        if (featurizedEntity.ObjectSettings != null && contextMapping.GetEquivalent(featurizedEntity.ObjectSettings) == null)
                        {
                            ObjectSettings clone = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel.AddObjectSettingsFromLibrary(targetObjectSpace, dstContentManagementModel, targetObjectSpace, featurizedEntity.ObjectSettings);
                            contextMapping.Add(featurizedEntity.ObjectSettings, clone);
                        }

                        // A named entity whose name set is neither mapped yet nor itself being
                        // copied is assigned to the destination set of the matching kind. A set
                        // that is none of the three kinds stays unmapped.
                        if (featurizedEntity is NamedEntity source && source.IsNamed && !contextMapping.SourceContains(source.NamedEntitySet) && !copyList.Contains(source.NamedEntitySet))
                        {
                            if (source.NamedEntitySet is LinearEntityNameSet)
                            {
                                contextMapping.Add(source.NamedEntitySet, dstLinearEntityNameSet);
                            }

                            if (source.NamedEntitySet is PointEntityNameSet)
                            {
                                contextMapping.Add(source.NamedEntitySet, dstPointEntityNameSet);
                            }

                            if (source.NamedEntitySet is SurfaceEntityNameSet)
                            {
                                contextMapping.Add(source.NamedEntitySet, dstSurfaceEntityNameSet);
                            }
                        }
                    }
                }

                return contextMapping;
            }

            /// <summary>
            /// Collects entities that the rules of the copied entities refer to but that are not
            /// copied themselves. The caller maps these to themselves, so copies keep pointing at
            /// the originals.
            /// </summary>
            private static ICollection<GeometricEntity> GetContextElements(ICollection<GeometricEntity> entitiesToCopy, ICollection<object> copyList)
            {
                ICollection<GeometricEntity> contextElements = new KeyedCollection<GeometricEntity>();
                foreach (GeometricEntity element in entitiesToCopy)
                {
                    BaseGeometricRule elementRule = element.GeometricRule;
                    if (elementRule != null)
                    {
                        foreach (GeometricEntity contextElement in elementRule.ReferencedGeometricEntities)
                        {
                            if (!contextElements.Contains(contextElement) 
                                && !entitiesToCopy.Contains(contextElement)
                                && !copyList.Contains(contextElement))
                            {
                                contextElements.Add(contextElement);
                            }
                        }
                    }
                }

                return contextElements;
            }

            /// <summary>
            /// Extends the base mapping with identity pairs for the context elements, for the
            /// linear definition unless it is in the copy list, and for the definition's active 3D
            /// rule when there is one. These objects are shared rather than duplicated.
            /// </summary>
            private CopyConnector GetCopyConnector(IObjectTracker targetObjectSpace, List<GeometricEntity> rootEntities, ICollection<object> copyList)
            {
                ContextMapping contextMapping = this.GetCopyConnector(targetObjectSpace, copyList);
                foreach (GeometricEntity entity in GetContextElements(rootEntities, copyList))
                {
                    contextMapping.Add(entity, entity);
                }

                if (!copyList.Contains(this.m_sectionToCopy.LinearDefinition))
                {
                    contextMapping.Add(this.m_sectionToCopy.LinearDefinition, this.m_sectionToCopy.LinearDefinition);
                }

                if (this.m_sectionToCopy.LinearDefinition.CurrentActive3dRule != null)
                {
                    contextMapping.Add(this.m_sectionToCopy.LinearDefinition.CurrentActive3dRule, this.m_sectionToCopy.LinearDefinition.CurrentActive3dRule);
                }

                return new CopyConnector(contextMapping);
            }

            /// <summary>
            /// Accepts every candidate, so the dependency analysis adds all dependents of the roots
            /// to the copy without filtering.
            /// </summary>
            private static bool AcceptDependentEntity(Entity source, Entity dependent, IRule rule)
            {
                return true;
            }

            /// <summary>
            /// Creates copy instances through the tracker's EC class registration for the CLR type.
            /// A type without a registration stops the whole copy with an exception.
            /// </summary>
            private object CreateInstance(IObjectTracker objectTracker, Type type)
            {
                TypedLightweightClass elementInfo = objectTracker.GetECClass(type);
                if (elementInfo == null)
                {
                    throw new Exception("Type not registered with ObjectSpace/Classmapper.");
                }

                return elementInfo.CreateClrInstanceAndAssignNewSyncId();
            }

            /// <summary>
            /// Completes the copy operation including adding the copied object in the target <see cref="IObjectTracker"/>.
            /// </summary>
            public void Commit()
            {
                // Returns without doing anything when no copy result exists.
                if (null == m_copiedObject)
                {
                    return;
                }

                // Runs two passes: every copied geometric entity is persisted first, and only then
                // the remaining copies, such as rules and the copied space.
                foreach (object copiedGeometricElement in this.m_copiedObject)
                {
                    if (copiedGeometricElement is GeometricEntity)
                    {
                        this.m_objectTracker.PersistChanges(copiedGeometricElement);
                    }
                }

                foreach (object copiedOthers in this.m_copiedObject)
                {
                    if (!(copiedOthers is GeometricEntity))
                    {
                        this.m_objectTracker.PersistChanges(copiedOthers);
                    }
                }
            }

            /// <summary>
            /// Creates a context for copying the elements in <see cref="SuperElevationSpace"/>.
            /// </summary>
            /// <param name="objectTracker">The target <see cref="IObjectTracker"/> to which the element is to be copied.</param>
            /// <param name="spaceToCopy">The <see cref="SuperElevationSpace"/>  elements to be copied.</param>
            public CopyContext(IObjectTracker objectTracker, SuperElevationSpace spaceToCopy)
            {
                // Everything from here to the end of the constructor runs eagerly, so a failure
                // while building the mapping or copying surfaces when the context is created, not
                // at `Commit`.
                this.m_sectionToCopy = spaceToCopy;
                this.m_objectTracker = objectTracker;
                this.m_rootEntities = new List<GeometricEntity>();
                foreach (GeometricEntity entity in spaceToCopy.GeometricEntities)
                {
                    this.m_rootEntities.Add(entity);
                }

                ICollection<object> copyList = this.CreateInitialCopyList(this.m_rootEntities);
                // The dependents are found from the same root snapshot; the accept callback lets
                // all of them through.
                ICollection<Entity> dependents = DependencyAnalyzer.GetDependentsFromRootListForCopyElement(this.m_rootEntities, AcceptDependentEntity);
                AddDependentsToList(copyList, dependents);

                // The mapping must be complete before `DeepCopy`, because the copy uses it to
                // decide how references to context objects are resolved.
                this.m_copyConnector = this.GetCopyConnector(this.m_objectTracker, this.m_rootEntities, copyList);

                this.m_copiedObject = ObjectImplementationHelper.DeepCopy(this.m_objectTracker, copyList, this.m_copyConnector, this.CreateInstance, null);
                // After copying, every `EnhancedRule` that references a source entity has that
                // reference replaced by the entity's copy. If the connector holds no `Entity`
                // copy, the `as` cast passes null as the replacement.
                foreach (object source in copyList)
                {
                    if (!(source is Entity contextEntity))
                    {
                        continue;
                    }

                    foreach (EnhancedRule connectedRule in contextEntity.GetRuleReferences<EnhancedRule>())
                    {
                        connectedRule.ReplaceReferenceEntity(contextEntity, this.m_copyConnector.GetCopy(contextEntity) as Entity);
                    }
                }
            }

            /// <summary>
            /// Gets <see cref="SuperElevationSpace"/> made out of the copied elements.
            /// </summary>
            /// <value>New <see cref="SuperElevationSpace"/>.
            /// </value>
            public SuperElevationSpace TargetSpace => this.m_copyConnector.GetCopy(this.m_sectionToCopy) as SuperElevationSpace;
        }
        #endregion GeometricSpace

        /// <summary>
        /// Leaves the holders without references and `m_hasNoModel` false; `Create` uses it.
        /// </summary>
        private SuperElevationSpace()
        {
        }

        internal static SuperElevationSpace Create()
        {
            return new SuperElevationSpace();
        }

        /// <summary>
        /// Chains to the two-argument constructor with `wantDtm` false, which sets `m_hasNoModel`
        /// to true, then resets it to false. The net result is `HasModel` true, the same as passing
        /// true.
        /// </summary>
        internal SuperElevationSpace(LinearEntity2dInPlan linearDefinition)
            : this(linearDefinition, false)
        {
            this.m_hasNoModel = false;
        }

        /// <summary>
        /// Creates a new, empty lane name set for each space. It stores the definition's current
        /// reverse status so that `Evaluate` can detect a later change.
        /// </summary>
        internal SuperElevationSpace(LinearEntity2dInPlan linearDefinition, bool wantDtm)
        {
            this.m_hasNoModel = !wantDtm;
            this.m_superElevationLaneEntityNameSet.ObjectReference = new SuperElevationLaneEntityNameSet();
            this.m_linearElement.ObjectReference = linearDefinition;
            this.m_isReferenceReversed = linearDefinition.ReverseStatus;
        }

        /// <summary>
        /// Create an instance of <seealso cref="SuperElevationSpace"/> without
        /// any surface model.
        /// </summary>
        /// <param name="objectTracker"><see cref="IObjectTracker"/> into which the instance should be created.</param>
        /// <param name="linearDefinition"><see cref="LinearEntity2d"/> that defines the plan of the instance .</param>
        /// <returns></returns>
        public static SuperElevationSpace CreateInstanceWithoutModel(IObjectTracker objectTracker, LinearEntity2dInPlan linearDefinition)
        {
            // Passing false gives `m_hasNoModel` true, so `HasModel` is false. The instance is
            // persisted before it is returned.
            SuperElevationSpace instance = new SuperElevationSpace(linearDefinition, false);
            objectTracker.PersistChanges(instance);
            return instance;
        }

        /// <summary>
        /// Returns whether the profile has a surface model.
        /// </summary>
        public bool HasModel
        {
            // Stored inverted: `HasModel` and `HasNoModel` read and write the single field
            // `m_hasNoModel`.
            get => !this.HasNoModel;
            internal set => this.HasNoModel = !value;
        }

        private bool m_hasNoModel;

        internal bool HasNoModel
        {
            get => m_hasNoModel;
            set => m_hasNoModel = value;
        }

        /// <summary>
        /// Create an instance of <seealso cref="SuperElevationSpace"/>.
        /// </summary>
        /// <param name="objectTracker"><see cref="IObjectTracker"/> into which the instance should be created.</param>
        /// <param name="linearDefinition"><see cref="LinearEntity2d"/> that defines the plan of the instance .</param>
        /// <returns></returns>
        public static SuperElevationSpace CreateInstance(IObjectTracker objectTracker, LinearEntity2dInPlan linearDefinition)
        {
            // Passing true gives `HasModel` true; the instance is persisted at once in the given
            // tracker.
            SuperElevationSpace instance = new SuperElevationSpace(linearDefinition, true);
            objectTracker.PersistChanges(instance);
            return instance;
        }

        /// <summary>
        /// Returns the appropriate <seealso cref="Bentley.RalmeNo.GeometryModel.GeometricSpaceType"/> for this instance.
        /// </summary>
        public override GeometricSpaceType GeometricSpaceType
        {
            get { return GeometricSpaceType.SuperElevationSpace; }
        }
        /// <summary>
        /// Free points made here are marked as internal construction geometry and are added to this
        /// space before being returned.
        /// </summary>
        private PointEntity2d CreatePointEntity2d(DPoint3d coordinates)
        {
            // Use Class GeometryClass = InternalConstruct !!
            PointEntity2d ee = PointEntity2d.Create(coordinates);
            ee.GeometryClass = GeometryClass.InternalConstruction;
            this.AddEntity(ee);
            return ee;
        }

        /// <summary>
        /// Creates a <seealso cref="Bentley.RalmeNo.GeometryModel.ConstrainedPointEntity2d"/>.
        /// </summary>
        /// <param name="tag">Tag used by the creator.</param>
        /// <param name="owner">Owner Rule.</param>
        /// <param name="baseelement">BaseElement.</param>
        /// <param name="pointElement">Value used to compute the constraining parameter of the constrained point.</param>
        /// <param name="geometry">Geometry (Extended is set to True if geometry is true).</param>
        /// <returns>Constrained Point Entity 2d.</returns>
        public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseelement, DPoint3d pointElement, bool geometry)
        {
            // The constrained point is created from the owner rule, the base element and a
            // coordinate, then added to this space.
            ConstrainedPointEntity2d ee = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pointElement, geometry);
            this.AddEntity(ee);
            return ee;
        }

        /// <summary>
        /// Creates a <seealso cref="Bentley.RalmeNo.GeometryModel.ConstrainedPointEntity2d"/>.
        /// </summary>
        /// <param name="tag">Tag used by the creator.</param>
        /// <param name="owner">Owner Rule.</param>
        /// <param name="baseelement">BaseElement.</param>
        /// <param name="pntOn">Value used to compute the constraining parameter of the constrained point.</param>
        /// <returns>Constrained Point Entity 2d.</returns>
        public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseelement, LinearPoint pntOn)
        {
            // This variant takes a `LinearPoint` instead of a coordinate and the extended-geometry
            // flag; it also adds the point to this space.
            ConstrainedPointEntity2d ee = ConstrainedPointEntity2d.Create(tag, owner, baseelement, pntOn);
            this.AddEntity(ee);
            return ee;
        }

        /// <summary>
        /// Gets the next available name for the specified type.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="namingPrefix">The naming prefix..</param>
        /// <returns></returns>
        public string GetNextAvailableName(Type type, string namingPrefix)
        {
            // The match is on the exact type, so any other type, including a derived one, reaches
            // the exception. Names come from the lane name set using the given prefix.
            if (type == typeof(SuperElevationLaneEntity))
            {
                return this.SuperElevationLaneEntityNameSet.GetNextAvailableName(namingPrefix, null);
            }

            throw new Exception("Not a geometric type.");
        }

        /// <summary>
        /// An adapter that forwards point creation to the owning space, so the points land in that
        /// space.
        /// </summary>
        private class PointEntity2dFactory : IPointEntity2dFactory
        {
            private SuperElevationSpace m_superElevationSpace;

            internal PointEntity2dFactory(SuperElevationSpace superElevationSpace)
            {
                m_superElevationSpace = superElevationSpace;
            }

            #region IPointEntity2dFactory Members
            public PointEntity2d CreatePointEntity2d(DPoint3d pointElement)
            {
                return m_superElevationSpace.CreatePointEntity2d(pointElement);
            }

            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseLinearEntity2dRule owner, LinearEntity2d baseElement, DPoint3d pointElement, bool useExtendedGeometry)
            {
                // The owner is cast explicitly, so an owner rule that is not a
                // `BaseConstrainedPointOwnerRule` throws `InvalidCastException`.
                return m_superElevationSpace.CreateConstrainedPointEntity2d(tag, (BaseConstrainedPointOwnerRule)owner, baseElement, pointElement, useExtendedGeometry);
            }

            #endregion IPointEntity2dFactory Members
        }

        /// <summary>
        /// An adapter with two constrained-point overloads; both delegate to the space so that each
        /// point is added to it.
        /// </summary>
        private class ConstrainedPointEntity2dFactory : IConstrainedPointEntity2dFactory
        {
            private SuperElevationSpace m_superElevationSpace;

            internal ConstrainedPointEntity2dFactory(SuperElevationSpace superElevationSpace)
            {
                m_superElevationSpace = superElevationSpace;
            }

            #region IConstrainedPointEntity2dFactory Members
            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, DPoint3d pointElement, bool useExtendedGeometry)
            {
                return m_superElevationSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pointElement, useExtendedGeometry);
            }

            public ConstrainedPointEntity2d CreateConstrainedPointEntity2d(int tag, BaseConstrainedPointOwnerRule owner, LinearEntity2d baseElement, LinearPoint pntOn)
            {
                return m_superElevationSpace.CreateConstrainedPointEntity2d(tag, owner, baseElement, pntOn);
            }

            #endregion IConstrainedPointEntity2dFactory Members
        }

        /// <summary>
        /// Gets the model from which the Surface Profile was derived.
        /// </summary>
        public override GeometricModel GeometricModel
        {
            // Derived on every read from the linear definition's space, so this space has no model
            // reference of its own.
            get { return this.LinearDefinition.GeometricSpace.GeometricModel; }
        }

        /// <summary>
        /// Reverses every 2D linear entity in the space and persists each one. The loop iterates
        /// over a copied list, which keeps it independent of the live entity collection while
        /// entities change.
        /// </summary>
        private void ReverseSpace(IObjectTracker objectSpace)
        {
            ICollection<LinearEntity2d> linearEntities = new List<LinearEntity2d>(GetGeometricEntities<LinearEntity2d>());
            foreach (LinearEntity2d linearEntity in linearEntities)
            {
                linearEntity.Reverse();
                objectSpace.PersistChanges(linearEntity);
            }
        }

        /// <summary>
        /// Gets the model element to which the surface profile is tied.
        /// </summary>
        public LinearEntity2dInPlan LinearDefinition
        {
            get => (LinearEntity2dInPlan)this.m_linearElement.ObjectReference;
        }

        /// <summary>
        /// Gets the named element set from which this model element has been drawn.
        /// </summary>
        public SuperElevationLaneEntityNameSet SuperElevationLaneEntityNameSet
        {
            get => (SuperElevationLaneEntityNameSet)this.m_superElevationLaneEntityNameSet.ObjectReference;
        }

        /// <summary>
        /// The reverse status of the linear definition as last seen; `Evaluate` compares it with
        /// the current status.
        /// </summary>
        private bool m_isReferenceReversed;

        internal bool IsReferenceReversed
        {
            get => this.m_isReferenceReversed;
            set => this.m_isReferenceReversed = value;
        }

        /// <summary>
        /// The change events are enumerated but ignored; the decision depends only on the reverse
        /// status. For example, stored false and current true reverses the space once and stores
        /// true, and a later evaluation with true again does nothing.
        /// </summary>
        RuleEvaluationReport IModelRule.Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
        {
            foreach (ObjectChangeInfo change in changeEvents)
            {
            }

            // With a null tracker nothing is reversed or persisted, yet the rule still reports
            // Accepted.
            if (objectTracker != null)
            {
                if (this.m_isReferenceReversed != this.LinearDefinition.ReverseStatus)
                {
                    this.ReverseSpace(objectTracker);
                }

                // The new status is stored and the space is persisted even when no reversal took
                // place.
                this.m_isReferenceReversed = this.LinearDefinition.ReverseStatus;
                objectTracker.PersistChanges(this);
            }

            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
        }

        /// <summary>
        /// Evaluation is short-term.
        /// </summary>
        EvaluationMode IRule.EvaluationMode => EvaluationMode.ShortTerm;

        IEnumerable<RuleImpactOnTarget> IRule.GetImpactOnTargets()
        {
            // Reports this space as its only target, in the not-modified state.
            yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.NotModified, this, false, false);
        }

        bool IRule.HasImpact(ObjectChangeInfo changeInfo)
        {
            // Only changes on application data trigger an evaluation.
            return changeInfo.IsOnApplicationData;
        }

        bool IRule.IsInterestedByPresentationChanges => false;

        bool IRule.IsInterestedByChangeForPresentation => false;

        ISynchronizableRule IRule.AsSynchronizable => null;

        /// <summary>
        /// Rule state is not stored: the getter always returns the default and the setter discards
        /// its value.
        /// </summary>
        RuleState IRule.RuleState
        {
            get => default(RuleState);
            set { }
        }

        bool IRule.EvaluateOnNew => false;

        bool IRule.EvaluateWhenReadOnly => false;

        IEnumerable<RuleInterestReference> IRule.GetInterests()
        {
            // The single interest is the linear definition, which is why changes to the plan line
            // lead to `Evaluate`.
            yield return new RuleInterestReference(this.LinearDefinition);
        }

        bool IRule.CanHaveManyInterests => false;
    }

    /// <summary>
    /// Implements a named geometry entity set intended to contain objects of
    /// type <see cref="SuperElevation.SuperElevationLaneEntity"/>.
    /// </summary>
    public class SuperElevationLaneEntityNameSet : NamedEntitySetReferencing
    {
        internal static SuperElevationLaneEntityNameSet Create()
        {
            return new SuperElevationLaneEntityNameSet();
        }

        /// <summary>
        /// Gets the lane entity corresponding to the specified name,
        /// or null if there is no such entity.
        /// </summary>
        /// <param name="name">Name to lookup.</param>
        /// <returns>Corresponding lane entity, or null.</returns>
        public SuperElevation.SuperElevationLaneEntity Get(string name)
        {
            // The `as` cast also yields null when the name exists but belongs to an entity of
            // another type.
            return base.Get(name) as SuperElevation.SuperElevationLaneEntity;
        }

        /// <summary>
        /// Adds the specified lane entity with the specified name.
        /// </summary>
        /// <param name="name">Name of lane entity</param>
        /// <param name="laneEntity">Lane entity to added.</param>
        /// <returns>Added lane entity (null if lane entity was already present).</returns>
        public SuperElevation.SuperElevationLaneEntity Add(string name, SuperElevation.SuperElevationLaneEntity laneEntity)
        {
            // The base result passes through an `as` cast, so any result that is not a lane entity
            // also comes back as null.
            return base.Add(name, laneEntity) as SuperElevation.SuperElevationLaneEntity;
        }
    }
    #region Rule Controller

    /// <summary>
    /// Defines the controller class for the DtmPondAnalysisRuleController class.
    /// </summary>
    public class DTMPondAnalysisRuleController : GeometricRuleController<DTMPondAnalysisRule>
    {
        private PointEntryHolder m_analysisPoint;
        /// <summary>
        /// The DTM the analysis runs on; it is set from the current rule or through
        /// `SetReferenceEntity`.
        /// </summary>
        private DTMEntity m_selectDTMEntity;

        private GeometricSpace m_geometricSpace;
        /// <summary>
        /// Set only by `Install` and handed to each new rule in `UpdateRule`.
        /// </summary>
        private ILinearEntity3dFactory m_factory;
        private EntryHolder<DistanceEntry> m_pondElevationHolder;
        private EntryHolder<AreaEntry> m_pondAreaHolder;
        private EntryHolder<DistanceEntry> m_pondDepthHolder;
        private EntryHolder<VolumeEntry> m_pondVolumeHolder;
        /// <summary>
        /// An optional clipped DTM; it is applied to a rule only when not null.
        /// </summary>
        private DTM m_clippedDTM;
        /// <summary>
        /// Initializes a new instance of the <see cref="DTMPondAnalysisRuleController"/> class.
        /// </summary>
        public DTMPondAnalysisRuleController()
            : base()
        {
            // With no rule to read from, every holder starts from `InitializeNullEntries`, so the
            // four results are zero.
            this.InitializeNullEntries();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DTMPondAnalysisRuleController"/> class.
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="rule"></param>
        public DTMPondAnalysisRuleController(IObjectTracker objectSpace, DTMPondAnalysisRule rule)
            : base(objectSpace, rule)
        {
            // The `finally` block guarantees non-null holders even if `SetEntries` throws partway
            // through. The exception still propagates, and then `SetPassiveEntries` is not
            // reached.
            try
            {
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Installs the rule controller
        /// </summary>
        /// <param name="objectSpace"></param>
        /// <param name="civilModel"></param>
        /// <param name="factory"></param>
        /// <param name="space"></param>
        public void Install(IObjectTracker objectSpace, CivilModel civilModel, ILinearEntity3dFactory factory, ThreeDSpace space)
        {
            // `GeometricSpace` and the factory stay null until this runs, so call it before
            // `UpdateRule`.
            this.InstallInternal(objectSpace, civilModel);
            this.m_factory = factory;
            this.m_geometricSpace = space;
        }

        /// <summary>
        /// Updates the rule
        /// </summary>
        public override void UpdateRule()
        {
            // Shallow copies keep the new rule from sharing entry objects with the holders. If a
            // holder's entry is missing or of another type, the `as` cast gives null and the code
            // below fails.
            PointEntry pt = this.m_analysisPoint.Entry.ShallowCopy() as PointEntry;
            AreaEntry pondArea = this.m_pondAreaHolder.Entry.ShallowCopy() as AreaEntry;

            DistanceEntry pondAvgDepth = this.m_pondDepthHolder.Entry.ShallowCopy() as DistanceEntry;
            VolumeEntry pondVolume = this.m_pondVolumeHolder.Entry.ShallowCopy() as VolumeEntry;
            DistanceEntry pondElevation = this.m_pondElevationHolder.Entry.ShallowCopy() as DistanceEntry;

            // Each update replaces `CurrentRule` with a newly built rule instead of changing the
            // existing one.
            this.CurrentRule = new DTMPondAnalysisRule(this.CivilModel, this.m_selectDTMEntity, pt.PointElement3d, pondArea, pondAvgDepth, pondElevation, pondVolume, this.m_factory, this.ObjectSpace);
            if (null != this.m_clippedDTM)
            {
                // The clipped DTM is applied only when one was set, so an update without
                // `SetClippedDTM` leaves the new rule unclipped.
                this.CurrentRule.SetClippedDTM(this.m_clippedDTM);
            }
        }

        /// <summary>
        /// Sets the current clipped DTM boundary for the analysis
        /// </summary>
        /// <param name="dtm"></param>
        public void SetClippedDTM(DTM dtm)
        {
            // Stores the DTM only; it reaches a rule at the next `UpdateRule`.
            m_clippedDTM = dtm;
        }
        /// <summary>
        /// Gets the Analysis Point entry holder.
        /// </summary>
        public PointEntryHolder AnalysisPoint
        {
            get { return this.m_analysisPoint; }
        }

        /// <summary>
        /// Gets the pondArea entry holder
        /// </summary>
        public EntryHolder<AreaEntry> PondAreaHolder
        {
            get { return this.m_pondAreaHolder; }
        }

        /// <summary>
        /// Gets the pondDepth entry holder
        /// </summary>
        public EntryHolder<DistanceEntry> PondDepthHolder
        {
            get { return this.m_pondDepthHolder; }
        }

        /// <summary>
        /// Gets the Elevation entry holder.
        /// </summary>
        public EntryHolder<DistanceEntry> PondElevationHolder
        {
            get { return this.m_pondElevationHolder; }
        }

        /// <summary>
        /// Gets the pondVolume entry holder
        /// </summary>
        public EntryHolder<VolumeEntry> PondVolumeHolder
        {
            get { return this.m_pondVolumeHolder; }
        }

        /// <summary>
        /// Gets the reference DTM entity
        /// </summary>
        public DTMEntity ReferenceDTMEntity
        {
            get { return this.m_selectDTMEntity; }
        }

        /// <summary>
        /// Sets the reference DTM entity
        /// </summary>
        /// <param name="dtmEntity"></param>
        public void SetReferenceEntity(DTMEntity dtmEntity)
        {
            // Like the clipped DTM, this choice affects the rule only at the next `UpdateRule`.
            this.m_selectDTMEntity = dtmEntity;
        }

        private void InitializeNullEntries()
        {
            // Fills only holders that are still null, so values loaded by `SetEntries` survive;
            // the defaults are zero entries.
            if (null == this.m_analysisPoint)
            {
                PointEntryHolder.CreateIfUndefined(ref this.m_analysisPoint, this);
            }

            if (null == this.m_pondAreaHolder)
            {
                this.m_pondAreaHolder = new EntryHolder<AreaEntry>(new AreaEntry(0));
            }

            if (null == this.m_pondDepthHolder)
            {
                this.m_pondDepthHolder = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }

            if (null == this.m_pondElevationHolder)
            {
                this.m_pondElevationHolder = new EntryHolder<DistanceEntry>(new DistanceEntry(0));
            }

            if (null == this.m_pondVolumeHolder)
            {
                this.m_pondVolumeHolder = new EntryHolder<VolumeEntry>(new VolumeEntry(0));
            }
        }

        private void InitEntries()
        {
            this.m_analysisPoint.IsPassive = false;
            this.m_pondAreaHolder.IsPassive = true;
            this.m_pondDepthHolder.IsPassive = true;
            this.m_pondElevationHolder.IsPassive = true;
            this.m_pondVolumeHolder.IsPassive = true;
        }

        private void SetEntries()
        {
            // Reloads every holder from the current rule, replacing the holder objects. The stored
            // entries are shallow copies, so edits made through the holders do not reach the rule
            // until `UpdateRule`.
            this.m_selectDTMEntity = this.CurrentRule.ReferenceDTMEntity;

            this.m_analysisPoint = PointEntryHolder.CreateFromShallowCopy(new PointEntry(this.CurrentRule.AnalysisPoint, true), this);
            this.m_pondVolumeHolder = new EntryHolder<VolumeEntry>(this.CurrentRule.PondVolume.ShallowCopy() as VolumeEntry);
            this.m_pondElevationHolder = new EntryHolder<DistanceEntry>(this.CurrentRule.PondElevation.ShallowCopy() as DistanceEntry);
            this.m_pondAreaHolder = new EntryHolder<AreaEntry>(this.CurrentRule.PondArea.ShallowCopy() as AreaEntry);
            this.m_pondDepthHolder = new EntryHolder<DistanceEntry>(this.CurrentRule.PondDepth.ShallowCopy() as DistanceEntry);
        }

        /// <summary>
        /// Marks the four results passive and leaves the analysis point's passive flag unchanged.
        /// </summary>
        private void SetPassiveEntries()
        {
            this.m_pondAreaHolder.IsPassive = true;
            this.m_pondDepthHolder.IsPassive = true;
            this.m_pondElevationHolder.IsPassive = true;
            this.m_pondVolumeHolder.IsPassive = true;
        }

        /// <summary>
        /// Specific to class overridden to update the parameters based on
        /// rule instance.
        /// </summary>       
        protected override void UpdateEntries()
        {
            // Same sequence as the rule constructor: load from the rule, backfill null holders
            // even on failure, then mark the results passive.
            try
            {
                this.SetEntries();
            }
            finally
            {
                this.InitializeNullEntries();
            }

            this.SetPassiveEntries();
        }

        /// <summary>
        /// Gets the associated GeometricSpace.
        /// </summary>
        public override GeometricSpace GeometricSpace
        {
            // Returns the space given to `Install`, or null before then.
            get
            {
                return this.m_geometricSpace;
            }
        }
    }
    #endregion Rule Controller
}
