/*
 * Holds one geometric data set: object holders that each wrap a named entity or component set or a
 * geometric space, lists of reference and parent models, three name strings, and one design-speed
 * delegate shared by every instance. Instances come from GeometricModelFactory through
 * CivilModel.GetOrCreateDataSetModel. That path runs Initialize, which fills each empty holder and
 * builds the plan space, while the three-dimensional and dynamic cross-section spaces are created
 * only on request. The Add methods build an entity or component on one of the spaces and register
 * it under a name in the matching set. The named-entity queries choose a search from the selection
 * criteria and can walk reference models recursively, with a depth limit of -1 meaning no limit.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.Exceptions;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.SuperElevation;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.GeometryModel.SightVisibility;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Represents the geometric model. 
    /// </summary>
    public class GeometricModel : DataSetModel
        {

        #region Delegate methods

        /// <summary>
        /// Signature of the static hook that maps doubles to doubles for a given 2D centerline; the
        /// model keeps one such delegate for all instances.
        /// </summary>
        public delegate Dictionary<double, double> GetDesignSpeedsDelegate(LinearEntity2d centerLine);

        #endregion
        #region Factory

        /// <summary>
        /// Returns a new factory on each call; the factory class shown has no fields, so any
        /// instance behaves the same.
        /// </summary>
        internal static GeometricModelFactory GetFactory()
            {
            return new GeometricModelFactory();
            }

        #endregion

        #region Public interface
        /// <summary>
        /// Gets the GeometricModel, allowing it not to exist.
        /// </summary>
        public static GeometricModel GetGeometricModelAndAllowDontExist(IObjectSpace objectSpace)
            {
            // Fixes the option to AllowDoNotExist and defers to GetGeometricModel.
            return GetGeometricModel(objectSpace, GetModelOptions.AllowDoNotExist);
            }

        public static GeometricModel GetGeometricModelAndCheckIfExist(IObjectSpace objectSpace)
            {
            // Fixes the option to CheckIfExist and defers to GetGeometricModel.
            return GetGeometricModel(objectSpace, GetModelOptions.CheckIfExist);
            }

        public static GeometricModel GetGeometricModelAndCreateIfDontExist(IObjectSpace objectSpace)
            {
            // Fixes the option to CreateIfNotExist and defers to GetGeometricModel.
            return GetGeometricModel(objectSpace, GetModelOptions.CreateIfNotExist);
            }

        /// <summary>
        /// Gets or Creates the GeometricModel  with an option of whether to assume the object does not exist or to create it from file if it's not already in memory.
        /// </summary>
        public static GeometricModel GetGeometricModel(IObjectSpace objectSpace, GetModelOptions opts)
            {
            // All three wrappers above land here. A new factory is passed on, so when CivilModel
            // needs to build the model it goes through the factory's CreateDataSetModel, which
            // returns an initialized model.
            return CivilModel.GetOrCreateDataSetModel<GeometricModel>(objectSpace, new GeometricModelFactory(), opts);
            }


        /// <summary>
        /// Sets the delegate used to get the design speeds.
        /// </summary>
        public static void SetDesignSpeedGetter(GetDesignSpeedsDelegate getDesignSpeedsDelegate)
            {
            // Stored in a static field, so one delegate serves every GeometricModel in the process
            // and a later call replaces the earlier one; passing null makes GetDesignSpeeds throw
            // again.
            s_designSpeedsDelegate = getDesignSpeedsDelegate;
            }

        public static GetDesignSpeedsDelegate GetDesignSpeeds
            {
            get
                {
                // SetDesignSpeedGetter must run first; reading this before that, or after null was
                // set, throws an InvalidOperationException routed through ThrowingPolicy.Apply.
                if (null == s_designSpeedsDelegate)
                    throw ThrowingPolicy.Apply(new InvalidOperationException
                        (@"Attempt to access the GetDesignSpeedsDelegate that is not defined."));

                return s_designSpeedsDelegate;
                }
            }

        #endregion

        #region Private Method

        /// <summary>
        /// Creates the GeometricModel
        /// </summary>
        internal static GeometricModel Create()
            {
            // Returns a bare model whose holders are all empty; unlike CreateGeometricModel it
            // skips Initialize, so the typed set and PlanSpace properties return null until
            // something fills the holders.
            return new GeometricModel();
            }

        private static GeometricModel CreateGeometricModel()
            {
            GeometricModel geometryModel = new GeometricModel();
            // Fills the holders straight after construction; the factory then calls Initialize
            // again, which changes nothing because Initialize only fills holders that are still
            // empty.
            geometryModel.Initialize();

            return geometryModel;
            }

        /// <summary>
        /// The setter swaps the whole list. GetReferenceModels and ReferenceModelsCount read the
        /// field at the moment they run, so they see the new list; entries must be GeometricModel,
        /// because enumeration casts each one.
        /// </summary>
        internal IList ReferenceModelList
            {
            get { return m_referenceModels; }
            set { m_referenceModels = value; }
            }

        /// <summary>
        /// Same contract as ReferenceModelList, for the list that ParentModels enumerates.
        /// </summary>
        internal IList ParentModelList
            {
            get { return m_parentModelList; }
            set { m_parentModelList = value; }
            }

        /// <summary>
        /// The internal holder properties expose the holder objects themselves; setting one
        /// replaces the holder, and the typed getters below read the same field, so they follow the
        /// replacement.
        /// </summary>
        internal IObjectHolder PlanSpaceHolder
            {
            get { return m_planSpaceHolder; }
            set { m_planSpaceHolder = value; }
            }

        internal IObjectHolder DynamicCrossSectionSpaceHolder
            {
            get { return m_dynamicCrossSectionSpaceHolder; }
            set { m_dynamicCrossSectionSpaceHolder = value; }
            }

        internal IObjectHolder ThreeDSpaceHolder
            {
            get { return m_threeDSpaceHolder; }
            set { m_threeDSpaceHolder = value; }
            }

        internal IObjectHolder PointEntityNameSetHolder
            {
            get { return m_pointEntityNameSetHolder; }
            set { m_pointEntityNameSetHolder = value; }
            }

        internal IObjectHolder LinearEntityNameSetHolder
            {
            get { return m_linearEntityNameSetHolder; }
            set { m_linearEntityNameSetHolder = value; }
            }

        internal IObjectHolder SurfaceEntityNameSetHolder
            {
            get { return m_surfaceEntityNameSetHolder; }
            set { m_surfaceEntityNameSetHolder = value; }
            }

        internal IObjectHolder SolidEntityNameSetHolder
            {
            get { return m_solidEntityNameSetHolder; }
            set { m_solidEntityNameSetHolder = value; }
            }

        internal IObjectHolder CellEntityNameSetHolder
            {
            get { return m_cellEntityNameSetHolder; }
            set { m_cellEntityNameSetHolder = value; }
            }

        internal IObjectHolder FeaturizedEntityNameSetHolder
            {
            get { return m_featurizedEntityNameSetHolder; }
            set { m_featurizedEntityNameSetHolder = value; }
            }

        internal IObjectHolder GeometricComponentNameSetHolder
            {
            get { return m_geometricComponentNameSetHolder; }
            set { m_geometricComponentNameSetHolder = value; }
            }

        internal IObjectHolder CorridorSetHolder
            {
            get { return m_corridorSetHolder; }
            set { m_corridorSetHolder = value; }
            }

        internal IObjectHolder SuperElevationSectionNameSetHolder
            {
            get { return m_superElevationSectionNamedEntitySetHolder; }
            set { m_superElevationSectionNamedEntitySetHolder = value; }
            }

        internal IObjectHolder CantEntityNameSetHolder
            {
            get { return m_cantEntityNameSetHolder; }
            set { m_cantEntityNameSetHolder = value; }
            }

		/// <summary>
		/// Backs SightVisibilitySectionNameSet, which reads through this property rather than the
		/// field; both resolve to the same holder.
		/// </summary>
		internal IObjectHolder SightVisibilitySectionNameSetHolder
            {
            get { return m_sightVisibilitySectionNameSetHolder; }
            set { m_sightVisibilitySectionNameSetHolder = value; }
            }
		#endregion

		#region Properties
		/// <summary>
		/// Gets the PlanSpace.
		/// </summary>
		public PlanSpace PlanSpace
			{
			// Cast with as, so this is null when the holder is empty or holds another type;
			// Initialize relies on that null to decide whether to build a plan space.
			get { return m_planSpaceHolder.ObjectReference as PlanSpace; }
			}
		/// <summary>
		/// Get the collection of reference models for this model.
		/// </summary>
		public IEnumerable<GeometricModel> GetReferenceModels()
			{
			// Iterator: the list is read when enumeration starts, not when the method is called,
			// and each entry is cast to GeometricModel, so a non-model entry throws
			// InvalidCastException partway through enumeration.
			foreach(GeometricModel refModel in m_referenceModels)
				yield return refModel;
			}
		/// <summary>
		/// Gets the number of reference models for this model.
		/// </summary>
		public Int32 ReferenceModelsCount
			{
			// Counts entries of the non-generic list without casting them.
			get { return m_referenceModels.Count; }
			}		

		/// <summary>
		/// Get the collection of parent models for this model.
		/// </summary>
		public IEnumerable<GeometricModel> ParentModels()
			{
			// Same lazy, casting enumeration as GetReferenceModels, over the parent list.
			foreach(GeometricModel parentModel in m_parentModelList)
				yield return parentModel;
			}

		/// <summary>
		/// Gets the DynamicCrossSectionSpace.
		/// </summary>
		public DynamicCrossSectionSpace DynamicCrossSectionSpace
			{
			// Null until CreateDynamicCrossSectionSpace runs, because Initialize never fills this
			// holder.
			get { return m_dynamicCrossSectionSpaceHolder.ObjectReference as DynamicCrossSectionSpace; }
			}

		/// <summary>
		/// Gets the ThreeDSpace.
		/// </summary>
		public ThreeDSpace ThreeDSpace
			{
			// Null until CreateThreeDSpaceIfNotExist runs; the DTM mesh and flow model Add methods
			// construct their components on this space.
			get { return m_threeDSpaceHolder.ObjectReference as ThreeDSpace; }
			}

		/// <summary>
		/// Gets the PointEntityNameSet.
		/// </summary>
		public PointEntityNameSet PointEntityNameSet
			{
			get
				{
				// This and the other name-set getters return null rather than throw when the
				// holder is empty, for example on a model made with Create and never initialized.
				return m_pointEntityNameSetHolder.ObjectReference as PointEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the LinearEntityNameSet.
		/// </summary>
		public LinearEntityNameSet LinearEntityNameSet
			{
			get
				{
				return m_linearEntityNameSetHolder.ObjectReference as LinearEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the SurfaceEntityNameSet.
		/// </summary>
		public SurfaceEntityNameSet SurfaceEntityNameSet
			{
			get
				{
				return m_surfaceEntityNameSetHolder.ObjectReference as SurfaceEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the SolidEntityNameSet.
		/// </summary>
		public SolidEntityNameSet SolidEntityNameSet
			{
			get
				{
				return m_solidEntityNameSetHolder.ObjectReference as SolidEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the CellEntityNameSet.
		/// </summary>
		public CellEntityNameSet CellEntityNameSet
			{
			get
				{
				return m_cellEntityNameSetHolder.ObjectReference as CellEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the FeaturizedEntityNameSet.
		/// </summary>
		public FeaturizedEntityNameSet FeaturizedEntityNameSet
			{
			get
				{
				return m_featurizedEntityNameSetHolder.ObjectReference as FeaturizedEntityNameSet;
				}
			}

		/// <summary>
		/// Gets the GeometricComponentNameSet.
		/// </summary>
		public GeometricComponentNameSet GeometricComponentNameSet
			{
			get
				{
				return m_geometricComponentNameSetHolder.ObjectReference as GeometricComponentNameSet;
				}
			}

		/// <summary>
		/// Gets the CorridorSet.
		/// </summary>
		public CorridorSet CorridorSet
			{
			get
				{
				return m_corridorSetHolder.ObjectReference as CorridorSet;
				}
			}

		/// <summary>
		/// Gets the SuperElevationSectionNamedEntitySet.
		/// </summary>
		public SuperElevationSectionNamedEntitySet SuperElevationSectionNamedEntitySet
			{
			get
				{
				return m_superElevationSectionNamedEntitySetHolder.ObjectReference as SuperElevationSectionNamedEntitySet;
				}
			}

		/// <summary>
		/// Gets the CantEntityNameSet.
		/// </summary>
		public CantEntityNameSet CantEntityNameSet
			{
			get
				{
				// Goes through the CantEntityNameSetHolder property instead of the field; that
				// property returns the same field, so the result is the same.
				return CantEntityNameSetHolder.ObjectReference as CantEntityNameSet;
				}
			}
	  
	    public SightVisibilitySectionNameSet SightVisibilitySectionNameSet
            {
			get
                {
                // Null on a model whose Initialize has not run, like the other set getters.
                return SightVisibilitySectionNameSetHolder.ObjectReference as SightVisibilitySectionNameSet;
                }
            }

		/// <summary>
        /// Gets or sets the Name of the geometricModel.
        /// </summary>

        public string Name
            {
            // Name, ModelName and FileName are independent plain fields with no validation; only
            // FileName feeds QualifiedName.
            get { return m_name; }
            set { m_name = value; }
            }

        public string ModelName
            {
            get { return m_modelName; }
            set { m_modelName = value; }
            }

        public string FileName
            {
            get { return m_fileName; }
            set { m_fileName = value; }
            }

		/// <summary>
		/// Gets the qualified name of this object for the case where there are multiple CivilModels within the container.
		/// </summary>
		public string QualifiedName
			{
			get 
				{
				// A model in an inactive CivilModel is qualified by its file name; for the active
				// CivilModel the result is String.Empty, so callers get no qualifier for local
				// content.
				if(!base.CivilModel.IsActive)
					return FileName;

 				return String.Empty;
				}
			}

		#endregion

        #region Public API

        /// <summary>
        /// Add new corridor to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of Corridor.</param>
        /// <param name="baseReference">Entity that represents the base line of Corridor.</param>
        /// <param name="corridorType">Type of Corridor.</param>
        public Corridor AddCorridor(string name, LinearEntity baseReference, Corridor.CorridorType corridorType, Corridor.CorridorSubType corSubType = Corridor.CorridorSubType.Corridor)
            {
            // The corridor is first created in CorridorSet on the plan space, then named in
            // GeometricComponentNameSet, so it ends up registered in both sets; by the time naming
            // runs, the corridor already sits in CorridorSet.
            Corridor corridor = CorridorSet.Add(PlanSpace, baseReference, corridorType, corSubType);

            GeometricComponentNameSet.Add(name, corridor);

            return corridor;
            }

        /// <summary>
        /// Add new corridor to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of Corridor.</param>
        /// <param name="baseReference">Entity that represents the base line of Corridor.</param>
        /// <param name="corridorType">Type of Corridor.</param>
        public Corridor AddCorridor(string name, LinearEntity baseReference, Corridor.CorridorType corridorType, IFeatureFactory factory, Corridor.CorridorSubType corSubType = Corridor.CorridorSubType.Corridor)

            {
            // Same two-step order as the overload above; the feature factory goes to the name set,
            // not to CorridorSet.
            Corridor corridor = CorridorSet.Add(PlanSpace, baseReference, corridorType, corSubType);

            GeometricComponentNameSet.Add(name, corridor, factory);

            return corridor;

            }

        /// <summary>
        /// Add new Super Elevation Section to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of Super Elevation section.</param>
        /// <param name="reference">2d Linear entity.</param>
        /// <param name="disDef">Enum that represents the distance definition along the referece.</param>
        public SuperElevationSectionNamedEntity AddSuperElevationSection(string name, LinearEntity2d reference, DistanceDefinition disDef)
            {
            // Delegates with a null feature factory, which is handed straight to the
            // SuperElevationSectionNamedEntity constructor.
            return AddSuperElevationSection(name, reference, disDef, null);
            }

        /// <summary>
        /// Add new Super Elevation section to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of Super Elevation section.</param>
        /// <param name="reference">2d Linear entity.</param>
        /// <param name="disDef">Enum that represents the distance definition along the referece.</param>
        public SuperElevationSectionNamedEntity AddSuperElevationSection(string name, LinearEntity2d reference, DistanceDefinition disDef, IFeatureFactory featureFactory)
            {
            // The requested name is run through GetNextAvailableName with an empty second
            // argument. The returned name, not the requested one, is used both in the constructor
            // and as the set key, so the entity's own name matches its key; callers should read
            // the final name from the returned entity.
            string nextName = SuperElevationSectionNamedEntitySet.GetNextAvailableName(name, "");
            SuperElevationSectionNamedEntity secNamedEntity = new SuperElevationSectionNamedEntity(PlanSpace, reference, disDef, nextName, featureFactory);

            SuperElevationSectionNamedEntitySet.Add(nextName, secNamedEntity);

            return secNamedEntity;
            }


		public SightVisibilitySectionNamedEntityRule  AddSightVisibilitySection(string name,
                                                CivilModel civilModel,
                                                GeometricModel geometryModel,
                                                double masterPerMeter,
                                                OptionEntry<SightDistanceMethod> sightDistanceMethodEntry,
                                                EyeAndObjectPositionSettings eyeAndPositionSettings,
                                                DistanceAlongEntry startDistanceEntry,
                                                DistanceAlongEntry stopDistanceEntry,
                                                SurfaceEntity refSurface, 
                                                SurfaceEntity refDesignSurface,
                                                LinearEntity2dInPlan refAlignment, 
                                                LinearEntity2dInPlan eyeRefAlignment,
                                                LinearEntity2dInPlan objectRefAlignment,
                                                double designSpeed, 
                                                DistanceEntry sightDistanceRequiredEntry,
                                                DistanceEntry sightDistanceRelaxedEntry,
                                                SightDistanceType sightDistanceType, 
                                                string settingsFile,
                                                string equationSettingsName,
                                                IFeatureFactory factory                                              
                                                )
            {
            // The rule object is built from all the inputs, and geometryModel is passed to it as
            // given, while registration always goes into this model's
            // SightVisibilitySectionNameSet regardless of which model was passed.
            SightVisibilitySectionNamedEntityRule sightDef = new SightVisibilitySectionNamedEntityRule
                                                                                                  (civilModel, 
                                                                                                   geometryModel,
                                                                                                   masterPerMeter,
                                                                                                   sightDistanceMethodEntry, 
                                                                                                   eyeAndPositionSettings,
                                                                                                   startDistanceEntry,
                                                                                                   stopDistanceEntry,
                                                                                                   refSurface,
                                                                                                   refDesignSurface,
                                                                                                   refAlignment,
                                                                                                   eyeRefAlignment,
                                                                                                   objectRefAlignment,
                                                                                                   designSpeed,
                                                                                                   sightDistanceRequiredEntry,
                                                                                                   sightDistanceRelaxedEntry, 
                                                                                                   sightDistanceType,
                                                                                                   settingsFile,
                                                                                                   equationSettingsName,
                                                                                                   factory
                                                                                                   );
            // The set stores the rule's TargetSightVisibilitySection under the name, not the rule
            // itself, and the caller receives the rule; unlike AddSuperElevationSection, the name
            // is used exactly as given.
            SightVisibilitySectionNameSet.Add(name, sightDef.TargetSightVisibilitySection);
            return sightDef;
            }

        /// <summary>
        /// Add a civilCell component to the GeometricModel. 
        /// </summary>
        /// <param name="name">Name of the CivilCell.</param>
        /// <returns>CivilCell</returns>
        internal CivilCell AddCivilCell(string name)
            {
            // Built on the plan space, so Initialize must have run for PlanSpace to be non-null;
            // internal, so civil cells are added only from within this assembly.
            CivilCell civilCell = new CivilCell(PlanSpace);

            GeometricComponentNameSet.Add(name, civilCell);

            return civilCell;
            }

        /// <summary>
        /// Add a new component to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of the Component.</param>
        public T AddComponent<T>(string name, IComponentFeatureFactory<T> componentFactory)
            where T: GeometricComponent
			{
			// The component factory decides the concrete T and which space it lives on; this
			// method only registers the result under the name.
			T geometricComponent = componentFactory.CreateComponent();

            GeometricComponentNameSet.Add(name, geometricComponent);

            return geometricComponent;
			}

        /// <summary>
        /// Add a civilObject component to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of the CivilObject.</param>
        /// <returns>CivilObject</returns>
        public CivilObject AddCivilObject(string name)
            {
            // Built on the plan space and registered by name, the same pattern as AddCivilCell but
            // public.
            CivilObject civilObject = new CivilObject(PlanSpace);

            GeometricComponentNameSet.Add(name, civilObject);

            return civilObject;
            }
        /// <summary>
        /// Add a pondObject component to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of the PondObject.</param>
        /// <returns>PondObject</returns>
        public PondObject AddPondObject(IObjectTracker objectSpace, String name, PondObjectCreationParameters param)
        {
            // Unlike the other Add methods, this one takes an object tracker and passes it to the
            // PondObject constructor together with the plan space and the creation parameters.
            PondObject PondObject = new PondObject(objectSpace, PlanSpace, param);

            GeometricComponentNameSet.Add(name, PondObject);

            return PondObject;
        }

		/// <summary>
        /// Add a DTMObject component to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of the DTMObject.</param>
        /// <returns>DTMObject</returns>
        public DTMMeshComponent AddDTMMeshComponent(string name)
            {
            // Built on ThreeDSpace, which Initialize does not create; CreateThreeDSpaceIfNotExist
            // has to run first for the component to receive a space.
            DTMMeshComponent dtmObject = new DTMMeshComponent(ThreeDSpace);

            GeometricComponentNameSet.Add(name, dtmObject);

            return dtmObject;
            }

        /// <summary>
        /// Add a DTMObject component to the GeometricModel with a factory.
        /// </summary>
        /// <param name="name">Name of the DTMObject.</param>
        /// <param name="factory">factory.</param>
        /// <returns>DTMObject</returns>
        public DTMMeshComponent AddDTMMeshComponent(string name, IFeatureFactory factory)
            {
            // Same as the overload above, except that the name set also receives the feature
            // factory.
            DTMMeshComponent dtmObject = new DTMMeshComponent(ThreeDSpace);

            GeometricComponentNameSet.Add(name, dtmObject, factory);

            return dtmObject;
            }

        /// <summary>
        /// Add a new flow model component to the GeometricModel.
        /// </summary>
        /// <param name="name">Name of the flow model component.</param>
        /// <param name="factory">factory.</param>
        /// <returns>FlowModelComponent</returns>
        public FlowModelComponent AddFlowModelComponent(string name, IFeatureFactory factory)
            {
            // Also built on ThreeDSpace, so the same precondition on CreateThreeDSpaceIfNotExist
            // applies.
            FlowModelComponent flowModelComponent = new FlowModelComponent(ThreeDSpace);                                                                                 

            GeometricComponentNameSet.Add(name, flowModelComponent, factory);

            return flowModelComponent;
            }

        
        /// <summary>
        /// Get all the geometric entities that are based on the given criteria.
        /// </summary>
        /// <param name="geometricModel">The geometric model.</param>
        /// <param name="selectionCriteria">criteria of selection</param>
        /// <returns>NamedEntity(s)</returns>
        public static IEnumerable<NamedEntity> GetNamedGeometricEntities(GeometricModel geometricModel, IObjectSpace objectSpace, GeometricEntitySelectionCriteria selectionCriteria)
            {
            // The branches are tried in order and only the first that applies runs: specific
            // components, then specific parent entities, then object settings by name, then a
            // general search of the model. In this first branch, only the listed components are
            // asked for their entities, and neither geometricModel nor objectSpace is read.
            if (EntitiesNestedInComponentsCriteria.SpecificOnly == selectionCriteria.EntitiesNestedInComponentsCriteria)
                {
                foreach(GeometricComponent component in selectionCriteria.SpecificComponentsToInclude)
                    {
                    foreach (NamedEntity namedEntity in component.GetNamedGeometricEntities(selectionCriteria))
                        yield return namedEntity;
                    }
                }
            else if (EntitiesNestedInParentGeometricEntitiesCriteria.SpecificOnly == selectionCriteria.EntitiesNestedInParentGeometricEntitiesCriteria)
                {
                // Only parents that are LinearEntity2dInPlan with a LongSectionSpace contribute,
                // and what they contribute is their profile entities; parents of any other type
                // yield nothing.
                foreach (GeometricEntity parentEntity in selectionCriteria.ParentGeometricEntitiesToInclude)
                    {
                    LinearEntity2dInPlan planEntity = parentEntity as Bentley.RalmeNo.GeometryModel.LinearEntity2dInPlan;
                    if (null != planEntity)
                        {
                        if(null != planEntity.LongSectionSpace)
                            {
                            // The active profile is yielded first so that it leads the output, and
                            // the loop below skips it by reference so that it is not yielded
                            // twice.
                            ProfileEntity activeEntity = planEntity.ActiveProfileEntity;
                            if (null != activeEntity)
                                {
                                // Construction-class profiles pass only when
                                // AllowConstructionObjects is set; the same test applies to every
                                // profile in the loop below.
                                if (Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == activeEntity.GeometryClass ||
                                    selectionCriteria.AllowConstructionObjects)
                                    yield return activeEntity;
                                }

                            foreach (ProfileEntity profileEntity in planEntity.LongSectionSpace.ProfileEntityNameSet)
                                {
                                if(profileEntity != activeEntity)
                                    {
                                    if (Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == profileEntity.GeometryClass ||
                                        selectionCriteria.AllowConstructionObjects)
                                        yield return profileEntity;
                                    }
                                }
                            }
                        }
                    }
                }
            else if (!string.IsNullOrEmpty(selectionCriteria.ObjectSettingsName))
                {
                // The settings-driven search starts at depth 0, with geometricModel as both the
                // receiver and the model whose CivilModel holds the settings.
                foreach (NamedEntity namedEntity in geometricModel.GetNamedGeometricEntities(objectSpace, geometricModel, selectionCriteria.ObjectSettingsName, selectionCriteria, 0))
                    yield return namedEntity;
                }
            else
                {
                // In the general case a null model yields an empty sequence rather than throwing.
                if (null != geometricModel)
                    {
                        foreach (NamedEntity namedEntity in geometricModel.GetNamedGeometricEntities(selectionCriteria, 0))
                            yield return namedEntity;
                    }
                }
            }
        
        private IEnumerable<NamedEntity> GetNamedGeometricEntities(IObjectSpace objectSpace, GeometricModel model, string featureDefinitionName, GeometricEntitySelectionCriteria selectionCriteria, Int32 nestDepth)
            {
            // Depth gate: -1 means unlimited; otherwise this level is searched only while
            // nestDepth has not passed SearchReferenceModelsDepth.
            if (nestDepth <= selectionCriteria.SearchReferenceModelsDepth || selectionCriteria.SearchReferenceModelsDepth == -1)
                {
                // Settings are looked up in the CivilModel of the model passed in; the recursive
                // call below passes each reference model in turn, so each queries its own.
                ContentManagementModel.ContentManagementModel beltalor = model.CivilModel.GetDataSetModel<ContentManagementModel.ContentManagementModel>();
                if(null != beltalor)
                    {
                    // Settings are looked up by name. If there is no content management model or
                    // no settings of that name, this level contributes nothing, but the
                    // reference-model walk below still runs because it sits outside these checks.
                    ObjectSettings fd = beltalor.GetObjectSettings(featureDefinitionName);
                    if(null != fd)
                        {
                        // Walks the entities that depend on the settings; dependents that are not
                        // FeaturizedEntity are skipped, and each featurized one, together with its
                        // representation tree, is matched against every requested type.
                        foreach(Entity entity in fd.GetDependentsEntities())
                            {
                            FeaturizedEntity fe = entity as FeaturizedEntity;
                            if (null != fe)
                                {
                                foreach (Type type in selectionCriteria.GetTypes())
                                    {
                                    foreach(FeaturizedEntity representation in GetMatchingRepresentations(fe, type))
                                        {
                                        GeometricEntity ge = representation as GeometricEntity;
                                        // Representations that are not GeometricEntity pass
                                        // without a geometry-class test, while geometric ones must
                                        // be Normal unless construction objects are allowed; an
                                        // entity matching two requested types is yielded once per
                                        // type.
                                        if(null == ge || Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == ge.GeometryClass ||
                                            selectionCriteria.AllowConstructionObjects)
                                            yield return representation;
                                        }
                                    }
                                }
                            }
                        }
                    }

                // Recursion needs room for one more level. With SearchReferenceModelsDepth 2,
                // depth 0 recurses (2 > 1) and depth 1 does not (2 > 2 is false), so only direct
                // references are searched; with 0 or 1 no reference model is searched, and with -1
                // the walk goes on through every level.
                if (selectionCriteria.SearchReferenceModelsDepth > nestDepth + 1 || selectionCriteria.SearchReferenceModelsDepth == -1)
                    {
                    foreach(GeometricModel refModel in this.GetReferenceModels())
                        {
                        // The settings name is passed on unchanged, with the reference model and
                        // a grown nestDepth.
                        foreach (NamedEntity namedEntity in refModel.GetNamedGeometricEntities(objectSpace, refModel, featureDefinitionName, selectionCriteria, nestDepth + 1))
                            yield return namedEntity;
                        }
                    }
                }
            }

        /// <summary>
        /// Depth-first match over the representation tree: the entity itself comes first when its
        /// runtime type equals or derives from the requested type, then the matches from each
        /// representation and, in turn, from their representations.
        /// </summary>
        private static IEnumerable<FeaturizedEntity> GetMatchingRepresentations(FeaturizedEntity fe, Type type)
            {
            Type type2 = fe.GetType();
            if (null != fe && type2 == type || type2.IsSubclassOf(type))
                yield return fe;

            foreach (FeaturizedEntity representation in fe.GetRepresentations())
                {
                foreach(FeaturizedEntity entity in GetMatchingRepresentations(representation, type))
                    yield return entity;
                }
            }

        private IEnumerable<NamedEntity> GetNamedGeometricEntities(GeometricEntitySelectionCriteria selectionCriteria, Int32 nestDepth)
            {
            // Starts a fresh visited list for one query; the overload below shares it through the
            // whole recursion.
            IList<GeometricModel> visitedModels = new List<GeometricModel>();;
            return GetNamedGeometricEntities(selectionCriteria, nestDepth, visitedModels);
            }

        private IEnumerable<NamedEntity> GetNamedGeometricEntities(GeometricEntitySelectionCriteria selectionCriteria, Int32 nestDepth, IList<GeometricModel> visitedModels)
            {
            // A model already in the list is skipped entirely, so a model reachable through two
            // reference paths, or through a cycle of references, is searched only once per query.
            if (!visitedModels.Contains(this))
                {
                visitedModels.Add(this);

                // With a limit of 0 the top call still runs, since 0 > 0 is false; a limit of -1
                // disables this check.
                if (nestDepth > selectionCriteria.SearchReferenceModelsDepth && selectionCriteria.SearchReferenceModelsDepth != -1)
                    yield break;

                // Top-level sets are scanned only when the search is not restricted to specific
                // components. Each requested type is mapped to the first family in this chain that
                // it equals or derives from; a type outside all of these families yields nothing.
                if (selectionCriteria.EntitiesNestedInComponentsCriteria != EntitiesNestedInComponentsCriteria.SpecificOnly)
                    {
                    foreach (Type type in selectionCriteria.GetTypes())
                        {
                        if (type == typeof(SurfaceEntity) ||
                            type.IsSubclassOf(typeof(SurfaceEntity)))
                            {
                            foreach (SurfaceEntity surfaceEntity in this.SurfaceEntityNameSet)
                                {
                                if (null != surfaceEntity)
                                    {
                                    Type type2 = surfaceEntity.GetType();
                                    // Compares the entity's runtime type with the requested type,
                                    // so asking for SurfaceEntity returns every surface kind,
                                    // while asking for a subclass narrows the result to that
                                    // subclass.
                                    if (type2 == type || type2.IsSubclassOf(type))
                                        {
                                        if (Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == surfaceEntity.GeometryClass ||
                                            selectionCriteria.AllowConstructionObjects)
                                            yield return surfaceEntity;
                                        }
                                    }
                                }
                            }
                        else if (type == typeof(LinearEntity) ||
                            type.IsSubclassOf(typeof(LinearEntity)))
                            {
                            foreach (LinearEntity linearEntity in this.LinearEntityNameSet)
                                {
                                if (null != linearEntity)
                                    {
                                    Type type2 = linearEntity.GetType();
                                    if (type2 == type || type2.IsSubclassOf(type))
                                        {
                                        if (Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == linearEntity.GeometryClass ||
                                            selectionCriteria.AllowConstructionObjects)
                                            yield return linearEntity;
                                        }
                                    }
                                }
                            }
                        else if (type == typeof(GeometricComponent) ||
                            type.IsSubclassOf(typeof(GeometricComponent)))
                            {
                            foreach (GeometricComponent component in this.GeometricComponentNameSet)
                                {
                                if (null != component)
                                    {
                                    Type type2 = component.GetType();
                                    if (type2 == type || type2.IsSubclassOf(type))
                                        {
                                        // Components are not filtered by geometry class;
                                        // ComponentsToExclude is the only filter that removes
                                        // them.
                                        if (!selectionCriteria.ComponentsToExclude.Contains(component))
                                            yield return component;
                                        }
                                    }
                                }
                            }
                        else if (type == typeof(SuperElevationSectionNamedEntity) ||
                            type.IsSubclassOf(typeof(SuperElevationSectionNamedEntity)))
                            {
                            foreach(SuperElevationSectionNamedEntity superElevation in this.SuperElevationSectionNamedEntitySet)
                                {
                                if(null != superElevation)
                                    {
                                    Type type2 = superElevation.GetType();
                                    // Super-elevation sections get no geometry-class or exclusion
                                    // test; only the type match applies.
                                    if (type2 == type || type2.IsSubclassOf(type))
                                        yield return superElevation;
                                    }
                                }
                            }
                        else if (type == typeof(CantEntity))
                            {
                            // Cant entities match only when the requested type is exactly
                            // CantEntity and the entity's runtime type is exactly that too, so
                            // subclasses are neither requested nor returned here; sight-visibility
                            // sections below follow the same exact rule.
                            foreach (CantEntity cantEntity in this.CantEntityNameSet)
                                {
                                if(null != cantEntity && cantEntity.GetType() == type)
                                    {
										yield return cantEntity;
                                    }
                                }
                            }
						else if (type == typeof(SightVisibilitySectionNamedEntity))
                            {
                            foreach (SightVisibilitySectionNamedEntity sightVisibilityEntity in this.SightVisibilitySectionNameSet)
                                {
                                if (null != sightVisibilityEntity && sightVisibilityEntity.GetType() == type)
                                    {
                                    yield return sightVisibilityEntity;
                                    }
                                }
                            }
                        else if (type == typeof(PointEntity) ||
                            type.IsSubclassOf(typeof(PointEntity)))
                            {
                            // Point entities follow the same derive-or-equal match and
                            // construction-class filter as surfaces and linear entities.
                            foreach (PointEntity pointEntity in this.PointEntityNameSet)
                                {
                                if (null != pointEntity)
                                    {
                                    Type type2 = pointEntity.GetType();
                                    if (type2 == type || type2.IsSubclassOf(type))
                                        {
                                        if (Bentley.RalmeNo.GeometryModel.GeometryClass.Normal == pointEntity.GeometryClass ||
                                            selectionCriteria.AllowConstructionObjects)
                                            yield return pointEntity;
                                        }
                                    }
                                }
                            }
                        }
                    }
                
                // Include appends the entities nested in each non-excluded component after the
                // top-level results; any other value of the criteria skips this step.
                if (EntitiesNestedInComponentsCriteria.Include == selectionCriteria.EntitiesNestedInComponentsCriteria)
                    {
                    foreach (GeometricComponent component in this.GeometricComponentNameSet)
                        {
                        if (!selectionCriteria.ComponentsToExclude.Contains(component))
                            {
                            foreach (NamedEntity ge in component.GetNamedGeometricEntities(selectionCriteria))
                                yield return ge;
                            }
                        }
                    }
                // Same one-more-level rule as the settings search. The shared visitedModels list
                // is passed down, so sibling and descendant searches see each other's marks.
                if (selectionCriteria.SearchReferenceModelsDepth > nestDepth + 1 || selectionCriteria.SearchReferenceModelsDepth == -1)
                    {
                    foreach (GeometricModel refModel in this.GetReferenceModels())
                        {
                        foreach (NamedEntity namedEntity in refModel.GetNamedGeometricEntities
                                                (selectionCriteria, nestDepth + 1, visitedModels))
                            yield return namedEntity;
                        }
                    }
                }
            }

            #endregion

            private void Initialize()
            {
            // Each holder is filled only when it is empty, so running Initialize twice, as the
            // factory path does, leaves existing sets in place. Surface and featurized sets are
            // made with constructors, the others through static Create.
            if (null == m_pointEntityNameSetHolder.ObjectReference)
                m_pointEntityNameSetHolder.ObjectReference = PointEntityNameSet.Create();

            if (null == m_linearEntityNameSetHolder.ObjectReference)
                m_linearEntityNameSetHolder.ObjectReference = LinearEntityNameSet.Create();

            if (null == m_surfaceEntityNameSetHolder.ObjectReference)
                m_surfaceEntityNameSetHolder.ObjectReference = new SurfaceEntityNameSet();

            if (null == m_solidEntityNameSetHolder.ObjectReference)
                m_solidEntityNameSetHolder.ObjectReference = SolidEntityNameSet.Create();

            if (null == m_cellEntityNameSetHolder.ObjectReference)
                m_cellEntityNameSetHolder.ObjectReference = CellEntityNameSet.Create();

            if (null == m_featurizedEntityNameSetHolder.ObjectReference)
                m_featurizedEntityNameSetHolder.ObjectReference = new FeaturizedEntityNameSet();

            if (null == m_geometricComponentNameSetHolder.ObjectReference)
                m_geometricComponentNameSetHolder.ObjectReference = GeometricComponentNameSet.Create();

            if (null == m_corridorSetHolder.ObjectReference)
                m_corridorSetHolder.ObjectReference = CorridorSet.Create();

            if (null == m_superElevationSectionNamedEntitySetHolder.ObjectReference)
                m_superElevationSectionNamedEntitySetHolder.ObjectReference = SuperElevationSectionNamedEntitySet.Create();

            if (null == m_cantEntityNameSetHolder.ObjectReference)
                m_cantEntityNameSetHolder.ObjectReference = CantEntityNameSet.Create();

			if (null == m_sightVisibilitySectionNameSetHolder.ObjectReference)
                m_sightVisibilitySectionNameSetHolder.ObjectReference = SightVisibilitySectionNameSet.Create();

            // The plan space is built last and gets its own Initialize before it is stored;
            // ThreeDSpace and DynamicCrossSectionSpace are left empty here.
            if (null == PlanSpace)
                {
                PlanSpace planSpace = PlanSpace.Create();
                planSpace.Initialize();

                m_planSpaceHolder.ObjectReference = planSpace;
                }
            }

        /// <summary>
        /// Creates a 3D Space for the model, if it doesn't already exist
        /// </summary>
        /// <returns>Returns true is new space has been created</returns>
        public Boolean CreateThreeDSpaceIfNotExist()
            {
            // Returns true only when a new space was made; an existing space is kept and false is
            // returned.
            Boolean created = false;
            if (null == ThreeDSpace)
                {
                ThreeDSpace threeDSpace = ThreeDSpace.Create();
                threeDSpace.Initialize();

                m_threeDSpaceHolder.ObjectReference = threeDSpace;
                created = true;
                }
            return created;
            }


        public DynamicCrossSectionSpace CreateDynamicCrossSectionSpace()
            {
            // Unlike the 3D helper, this always creates and initializes a new space and replaces
            // any earlier one in the holder.
            DynamicCrossSectionSpace dynamicCrossSectionSpace = DynamicCrossSectionSpace.Create();
            dynamicCrossSectionSpace.Initialize();

            m_dynamicCrossSectionSpaceHolder.ObjectReference = dynamicCrossSectionSpace;
            return dynamicCrossSectionSpace;
            }
       

        #region Attributes

		#region Featurized entities

        /// <summary>
        /// One holder per named set; Initialize fills them and the typed properties read them back
        /// with as casts.
        /// </summary>
        private IObjectHolder m_pointEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_linearEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_surfaceEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_solidEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_cellEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_featurizedEntityNameSetHolder = new ObjectHolder();
        private IObjectHolder m_geometricComponentNameSetHolder = new ObjectHolder();
        private IObjectHolder m_corridorSetHolder = new ObjectHolder();
        private IObjectHolder m_superElevationSectionNamedEntitySetHolder = new ObjectHolder();
        private IObjectHolder m_cantEntityNameSetHolder = new ObjectHolder();

        #endregion

        #region Spaces
        /// <summary>
        /// Holders for the three spaces; only the plan space is filled by Initialize, the other two
        /// by their own create methods.
        /// </summary>
        private IObjectHolder m_planSpaceHolder = new ObjectHolder();
        private IObjectHolder m_dynamicCrossSectionSpaceHolder = new ObjectHolder();
        private IObjectHolder m_threeDSpaceHolder = new ObjectHolder();

        #endregion

		#region Sight Visibility 
	    /// <summary>
	    /// Holder for the sight-visibility set, filled by Initialize like the others.
	    /// </summary>
	    private IObjectHolder m_sightVisibilitySectionNameSetHolder = new ObjectHolder();
		#endregion
        #region Member variables

        /// <summary>
        /// Non-generic lists; the enumerators cast each entry to GeometricModel.
        /// </summary>
        private IList m_referenceModels;
        private IList m_parentModelList;
        private String m_name;
        private String m_modelName;
        private String m_fileName;
		/// <summary>
		/// Static, so it is shared by every model and set only through SetDesignSpeedGetter.
		/// </summary>
		private static GetDesignSpeedsDelegate s_designSpeedsDelegate;

        #endregion

        #region Constructor

        /// <summary>
        /// Protected, so instances come from Create, CreateGeometricModel or subclasses. Only the
        /// two lists are set here; the holders start empty through their field initializers.
        /// </summary>
        protected GeometricModel()
            {
            this.m_referenceModels = new ArrayList();
            this.m_parentModelList = new ArrayList();
            }
        #endregion
        #endregion
        #region Factory

        /// <summary>
        /// Handed to CivilModel.GetOrCreateDataSetModel; its explicit CreateDataSetModel is the
        /// path that yields an initialized model.
        /// </summary>
        internal class GeometricModelFactory : IDataSetModelFactory<GeometricModel>
            {
            #region Implementation of IDataSetModelFactory<GeometricModel>

            GeometricModel IDataSetModelFactory<GeometricModel>.CreateDataSetModel()
                {
                    // CreateGeometricModel has already called Initialize, so the second call below
                    // finds every holder filled and changes nothing.
                    GeometricModel geometricModel = GeometricModel.CreateGeometricModel();

                    geometricModel.Initialize();

                    return geometricModel;
                }

            #endregion
            }

		#endregion
        }
    }
