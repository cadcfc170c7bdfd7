/*
 * Defines the DTM filter, the filter group, their name sets and the group model. It also defines a
 * singleton manager that tracks the current group model and a set of library models, and brings
 * library content into the current model. The manager follows object space events. Opening a space
 * loads its model and, once, the library files. Closing clears the current model. A client change
 * clears both the current model and the libraries. The nested provider collects library models as
 * files load, keyed by model name, which is the connection's display label. Synchronization runs a
 * group synchronizer and then a filter synchronizer for each library. The filter and group types
 * implement SyncFrom to copy a library entity's state into themselves.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.Objects;


namespace Bentley.RalmeNo.TMGraphicalFiltersModel
{
    /// <summary>
    /// A filter that adds a description, a surface feature type and a link flag to the base Filter.
    /// Copy, update and sync each carry these fields across.
    /// </summary>
    public class DTMFilter : Filter, ISyncronizable
    {
		#region [Fields] 
		#region [Model Fields] 
        private string            m_description       = string.Empty;
        /// <summary>
        /// New filters start as BreakLine unless the public constructor or a later set changes the
        /// type.
        /// </summary>
        private SurfaceFeatureType m_featureType       = SurfaceFeatureType.BreakLine;
        private string            m_sourceECKey       = string.Empty;
        private bool              m_linkFeatures      = false;
		#endregion

		#region [Model Misc Fields] 
        /// <summary>
        /// Holds the UI message callback only while SyncFrom runs. The finally block there resets
        /// it to null.
        /// </summary>
        private Action<INamedEntity> m_presentationSync = null;	
		#endregion
		#endregion [Fields] 
		
		#region [Construction/Wrapup/Initialization] 
        protected DTMFilter() { }
        /// <summary>
        /// Used by the EC binder as the instance factory, since the parameterless constructor is
        /// protected.
        /// </summary>
        internal static DTMFilter Create()
        {
            return new DTMFilter();
        } //Create().
        #endregion [Construction/Wrapup/Initialization] 

		#region [Access] 
        public DTMFilter(string description, SurfaceFeatureType featureType) : base()
        {
            this.m_description = description;
            this.m_featureType = featureType;
        }

        /// <summary>
        /// The target must be a DTMFilter. The source name is written to CopiedName, and the other
        /// three fields are copied directly.
        /// </summary>
        protected override Filter OnCopy(Filter newFilter)
        {
            (newFilter as DTMFilter).Description   = this.m_description;
            (newFilter as DTMFilter).FeatureType   = this.m_featureType;
            (newFilter as DTMFilter).CopiedName    = this.Name;
            (newFilter as DTMFilter).LinkFeatures = this.m_linkFeatures;
            return newFilter as DTMFilter;
        }

        /// <summary>
        /// A null template leaves the filter unchanged. Otherwise the three fields are copied
        /// before the base update runs.
        /// </summary>
        public void Update(DTMFilter templateFilter)
        {
            if (templateFilter != null)
            {
                this.Description   = templateFilter.Description;
                this.FeatureType   = templateFilter.FeatureType;
                this.LinkFeatures  = templateFilter.LinkFeatures;
                base.Update(templateFilter);
            }
        }
        public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }
        public SurfaceFeatureType FeatureType
        {
            get { return m_featureType; }
            set { m_featureType = value; }
        }
        public bool LinkFeatures
        {
            get { return m_linkFeatures; }
            set { m_linkFeatures = value; }
        }

        /// <summary>
        /// Creates a blank DTMFilter and fills it through the base Copy.
        /// </summary>
        public override Filter CreateUICopy()
        {
            DTMFilter dtmFilter = new DTMFilter();
            base.Copy(dtmFilter);
            return dtmFilter;
        }

        /// <summary>
        /// Returns a label for the filter kind. A Point filter whose element types include text,
        /// hotspot points or annotation entries reads Point/Text. Any other Point filter reads
        /// Point. Every other feature type reads Linear, so a BreakLine filter gives Linear
        /// whatever its element types are.
        /// </summary>
        public string FilterType
        {
            get
            {
                if (m_featureType == SurfaceFeatureType.Point)
                {
                    if (base.ElementTypeFilter.Contains(CadSystem.ElementType.Text) ||
                         base.ElementTypeFilter.Contains(CadSystem.ElementType.HotspotPoint) ||
                         base.ElementTypeFilter.Contains(CadSystem.ElementType.AnnotationEntry))
                        return "Point/Text";
                    else
                        return "Point";
                }
                else
                {

                    return "Linear";
                }
            }
        }

        /// <summary>
        /// A hook for subclasses that SyncFrom runs after the copy. It does nothing here.
        /// </summary>
        public virtual void OnSyncFrom(IObjectTracker targetObjectSpace,
                                  DataSetModel targetModel,
                                  IObjectTracker libraryObjectSpace,
                                  Entity sourceEntity,
                                  Action<INamedEntity> presentationSync)
        {

        }
        #endregion
        #region ISyncronizable Members

        /// <summary>
        /// Does nothing unless the source is a DTMFilter and the target model is a
        /// DTMFilterGroupModel.
        /// </summary>
        public void SyncFrom(IObjectTracker targetObjectSpace,
                         DataSetModel targetDatasetModel,
                         IObjectTracker libraryObjectSpace,
                         Entity sourceEntity,
                         Action<INamedEntity> presentationSync)
        {
            DTMFilter sourceFilter = sourceEntity as DTMFilter;
            if (sourceFilter == null)
                return;

            DTMFilterGroupModel targetModel = targetDatasetModel as DTMFilterGroupModel;
            if (targetModel == null) return;

            this.m_presentationSync = presentationSync;  // switch on presentation of messanges to the UI
            try
            {
                // The library filter copies itself onto this object, overwriting its values before
                // the subclass hook runs.
                sourceFilter.Copy(this);

                this.OnSyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceEntity, presentationSync);
            }
            finally
            {
                // Runs even if the copy or the hook throws, so the callback is never kept past
                // this call.
                this.m_presentationSync = null;
            }
        }
        #endregion

    }

    /// <summary>
    /// A filter group model whose two name sets are DTMFilterGroupNameSet and DTMFilterNameSet.
    /// </summary>
    public class DTMFilterGroupModel : FilterGroupModel
    {
        protected DTMFilterGroupModel()
        { }

        internal static DTMFilterGroupModel Create() 
         {
             return new DTMFilterGroupModel();
         }
 
     /// <summary>
     /// Creates empty name sets and attaches them through the base holders. The factory below calls
     /// this right after construction, but the Create path used by the EC binder does not.
     /// </summary>
     public override void Initialize()
        {
             DTMFilterGroupNameSet groupNameSet = DTMFilterGroupNameSet.Create();
             base.FilterGroupNameSetHolder.ObjectReference = groupNameSet;
             DTMFilterNameSet filterNameSet = DTMFilterNameSet.Create();
             base.FilterNameSetHolder.ObjectReference = filterNameSet;
        }
        /// <summary>
        /// Passed to CivilModel.GetOrCreateDataSetModel, so a model created there starts with both
        /// name sets attached.
        /// </summary>
        internal class DTMFilterGroupModelFactory : IDataSetModelFactory<DTMFilterGroupModel>
        {
               DTMFilterGroupModel IDataSetModelFactory<DTMFilterGroupModel>.CreateDataSetModel()
               {
                    DTMFilterGroupModel dtmFilterGroup = new DTMFilterGroupModel();
                    dtmFilterGroup.Initialize();
                    return dtmFilterGroup;
               }            
   
        }
    }

    public class DTMFilterModelManager : ISyncronizableDatasetModelManager
    {
        static private DTMFilterModelManager s_dtmFilterModelManager;

        #region [Fields] 

        private DTMFilterGroupModel m_currentDTMFilterModel;
        /// <summary>
        /// Library models keyed by model name. A name that is seen again keeps the first model
        /// stored under it.
        /// </summary>
        private IDictionary<string, DTMFilterGroupModel> m_dtmFilterModelLibraries = new Dictionary<string, DTMFilterGroupModel>();
        private CadSystem.IDgnLibModelManager m_dgnLibModelManager;

        #endregion

        #region [Construction] 
        private DTMFilterModelManager()
        {
            // Construction needs the service manager to provide the object space manager and the
            // library model manager factory already.
            var objectSpaceManager = Bentley.RalmeNo.ServiceManager.Instance.GetService<Bentley.RalmeNo.CadSystem.IObjectSpaceManager>();
            m_dgnLibModelManager = ServiceManager.Instance.GetService<CadSystem.IDgnLibModelManagerFactory>().Create(new DgnLibModelProvider(this));

            // The handler is subscribed first. An object space that is already open is then loaded
            // at once rather than waiting for the next open event.
            objectSpaceManager.ObjectSpaceChangeEvent += objectSpaceManager_ObjectSpaceChangeEvent;
            if (objectSpaceManager.ObjectSpace != null)
                this.InitializeFromObjectSpace(objectSpaceManager.ObjectSpace);
        }

        private void objectSpaceManager_ObjectSpaceChangeEvent(object sender, Bentley.RalmeNo.CadSystem.ObjectSpaceChangeEventsArgs e)
        {
            switch (e.Change)
            {
                // A client change drops both the libraries and the current model. Closing a space
                // drops only the current model and keeps the libraries.
                case Bentley.RalmeNo.CadSystem.ObjectSpaceChangeEventsArgs.ChangeType.ClientChanged:
                    this.Clear();
                    break;
                case Bentley.RalmeNo.CadSystem.ObjectSpaceChangeEventsArgs.ChangeType.ObjectSpaceClosed:
                    this.CurrentDTMFilterModel = null;
                    break;
                case Bentley.RalmeNo.CadSystem.ObjectSpaceChangeEventsArgs.ChangeType.ObjectSpaceOpened:
                    this.InitializeFromObjectSpace(e.ObjectSpace);
                    break;
            }
        }

        private void Clear()
        {
            this.m_dtmFilterModelLibraries.Clear();
            this.CurrentDTMFilterModel = null;
        }
 
          private void InitializeFromObjectSpace(IObjectSpace objectSpace)
           {
                 // Reloads only when there is no current model or the current model belongs to
                 // another object space. Library files are loaded only if the library manager
                 // reports them as not yet loaded.
                 if (this.CurrentDTMFilterModel == null || this.CurrentDTMFilterModel.ActiveObjectSpace != objectSpace)
                 {
                     this.LoadCurrent(false, objectSpace);

                     if (!this.m_dgnLibModelManager.IsLibraryFilesLoaded)
                         this.m_dgnLibModelManager.LoadLibraryFiles(false);
                 }
           }

          /// <summary>
          /// Reloads the current model from whatever object space the object space manager holds
          /// now.
          /// </summary>
          public void RefreshDTMFilterModel()
          {
               var objectSpaceManager = Bentley.RalmeNo.ServiceManager.Instance.GetService<Bentley.RalmeNo.CadSystem.IObjectSpaceManager>();
               this.LoadCurrent(false, objectSpaceManager.ObjectSpace);

          }
        #endregion
        /// <summary>
        /// The schema factory stores this method as a callback. Running it creates the manager if
        /// needed and registers it with the synchronizer manager.
        /// </summary>
        public static void Register()
        {
            DgnLibSyncronizerManager.Instance.Register(DTMFilterModelManager.Instance);
        }

        #region [Access] 
        static public DTMFilterModelManager Instance
        {
            get
            {
                if (s_dtmFilterModelManager == null)
                {
                    s_dtmFilterModelManager = new DTMFilterModelManager();
                }
                return s_dtmFilterModelManager;
            }
        }
        static public DTMFilterGroupModel GetDTMFilterGroupModel(IObjectSpace objectSpace, GetModelOptions opts)
        {
            // Uses the model factory, so a model created here has both name sets attached.
            return CivilModel.GetOrCreateDataSetModel<DTMFilterGroupModel>(objectSpace, new DTMFilterGroupModel.DTMFilterGroupModelFactory(), opts);
        }

        /// <summary>
        /// Names the model after the connection's display label and records its object space. That
        /// name is also the key in the library dictionary.
        /// </summary>
        private DTMFilterGroupModel SetDTMFilterModel(Bentley.RalmeNo.Objects.IObjectSpace objectSpace, GetModelOptions opts) 
        {
            DTMFilterGroupModel dtmFilterModel = GetDTMFilterGroupModel(objectSpace, opts);
            if (dtmFilterModel != null)
            {
                dtmFilterModel.Name = objectSpace.ECConnection.DisplayLabel;
                dtmFilterModel.ActiveObjectSpace = objectSpace;
            }
            return dtmFilterModel;
        }
        private void LoadCurrent(bool createCivilModel, IObjectSpace objectSpace)
        {
            // Cleared first, so if retrieval throws, the current model stays null instead of
            // pointing at the previous object space.
            this.CurrentDTMFilterModel = null;
            this.CurrentDTMFilterModel = SetDTMFilterModel(objectSpace, GetModelOptions.AllowDoNotExist);
        }

        public bool IsObjectSpaceForActiveDGN(IObjectSpace objectSpace)
        {
            CivilModel civilModel = CivilModel.GetCivilModelAndAllowDontExist(objectSpace);
            // True only when a civil model exists for the object space and it is active.
            return civilModel != null && civilModel.IsActive;
        }

          public DTMFilterGroupModel CurrentDTMFilterModel
          {
               get { return m_currentDTMFilterModel; }
               set { this.m_currentDTMFilterModel = value; }
          }
          
          public IObjectSpace GetActiveObjectSpace
          {
              get
              {
                  // Reads through the current model, so a current model must already be loaded.
                  return CurrentDTMFilterModel.ActiveObjectSpace;
              }
          }
                    
        public IDictionary<string, DTMFilterGroupModel> DTMFilterModelLibrary
        {
            get { return m_dtmFilterModelLibraries; }
        }

        #region ISyncronizableDatasetModelManager Members

        public CadSystem.IDgnLibConfigProvider DgnLibConfigProvider
        {
            get { return this.m_dgnLibModelManager; }
        }

        public void PreSyncronizeDGNLibContent(IObjectSpace currentObjectSpace)
        {
        }

        public void PostSyncronizeDGNLibContent(IObjectSpace currentObjectSpace)
        {
        }

        /// <summary>
        /// Returns at once if the current object space has no group model. For each library, groups
        /// are synchronized before filters. Both come from the library's name sets into the current
        /// model's name sets. An empty library dictionary means nothing is synchronized.
        /// </summary>
        public void SyncronizeDGNLibContent(IObjectSpace currentObjectSpace, 
            Action<INamedEntity> presentationSync,
            Func<INamedEntity, bool> syncronized)
        {
            DTMFilterGroupModel currentModel = GetDTMFilterGroupModel(currentObjectSpace, GetModelOptions.AllowDoNotExist);
            if (currentModel == null)
                return;

            foreach (var lib in this.m_dtmFilterModelLibraries)
            { 
                // A new synchronizer is made for each library and each kind. It is given the
                // library's object space alongside the current one.
                var groupSyncronizer = new Syncronizer<DTMFilterGroup>();
                groupSyncronizer.Syncronize(currentModel, 
                    currentModel.FilterGroupNameSet,  lib.Value.FilterGroupNameSet,
                    currentObjectSpace, lib.Value.ActiveObjectSpace, presentationSync, syncronized);

                var filterSyncronizer = new Syncronizer<DTMFilter>();
                filterSyncronizer.Syncronize(currentModel,
                    currentModel.FilterNameSet, lib.Value.FilterNameSet,
                    currentObjectSpace, lib.Value.ActiveObjectSpace, presentationSync, syncronized);
            }
        }

        #endregion

        /// <summary>
        /// IDgnLibModelProvider implemetation.
        /// </summary>

        private class DgnLibModelProvider : CadSystem.IDgnLibModelProvider, CadSystem.IDgnLibConfigProvider
        {
            private DTMFilterModelManager m_parentInst;
            internal DgnLibModelProvider(DTMFilterModelManager parentInst)
            {
                this.m_parentInst = parentInst;
            }

            #region IDgnLibModelProvider Members

            /// <summary>
            /// Names of the configuration variables the library loader reads, yielded in this
            /// order.
            /// </summary>
            public IEnumerable<string> GetConfigVariable()
            {
                yield return "CIVIL_CIVILTMDGNLIBLIST";
                yield return "MS_DGNLIBLIST";
            }

            /// <summary>
            /// Runs for each library model. It gets the group model of that object space, names it
            /// and stores it under that name unless the name is already present. It returns false
            /// only when no model is obtained.
            /// </summary>
            public bool LoadApplicationModel(IObjectSpace objectSpace, string fileName, string modelName)
            {
                DTMFilterGroupModel tmModel = m_parentInst.SetDTMFilterModel(objectSpace, GetModelOptions.AllowDoNotExist);
                if (tmModel == null)
                    return false;

                if (!this.m_parentInst.m_dtmFilterModelLibraries.ContainsKey(tmModel.Name))
                    this.m_parentInst.m_dtmFilterModelLibraries.Add(tmModel.Name, tmModel);

                return true;
            }
            #endregion
        }
        #endregion
     }

    /// <summary>
    /// A name set whose filters come from DTMFilterFactory.
    /// </summary>
    public class DTMFilterNameSet : FilterNameSet 
    {
		protected DTMFilterNameSet()
			:base()
		{ }
		
		internal static DTMFilterNameSet Create() 
		{
			return new DTMFilterNameSet();
		}

          public override INamedEntityFactory GetFilterFactory()
          {
              return DTMFilterFactory.Instance;
          }
    }

    /// <summary>
    /// A filter group with a description. Its SyncFrom also brings in the filters that the library
    /// group lists.
    /// </summary>
    public class DTMFilterGroup : FilterGroup, ISyncronizable
    {
		#region [Fields]
		#region [Model Fields]
        private string            m_description    = string.Empty;
        #endregion
		#region [Model Misc Fields]
        private Action<INamedEntity> m_presentationSync = null;	
		#endregion
		#endregion [Fields] 
		
		#region [Construction/Wrapup/Initialization] 
        protected DTMFilterGroup() { }

        internal static DTMFilterGroup Create()
        {
            return new DTMFilterGroup();
        } //Create()

        /// <summary>
        /// Overrides the base initialisation with an empty body.
        /// </summary>
        public override void Initialise() {}
        #endregion [Construction/Wrapup/Initialization]

		#region [Access] 
          public string Description
        {
            get { return m_description; }
            set { m_description = value; }
        }

        /// <summary>
        /// Copies the name as CopiedName, plus the description. Filters are added by reference, not
        /// cloned, so both groups hold the same filter objects.
        /// </summary>
        protected override FilterGroup OnCopy(FilterGroup newFilterGroup)
        {
            DTMFilterGroup dtmnewFilterGroup = (newFilterGroup as DTMFilterGroup);
            dtmnewFilterGroup.CopiedName = this.Name; //copy name
            dtmnewFilterGroup.Description = this.m_description;
            foreach (DTMFilter filter in this.FilterList)
            {
                dtmnewFilterGroup.FilterList.Add(filter);
            }
            return dtmnewFilterGroup;
        }

        public virtual void OnSyncFrom(IObjectTracker targetObjectSpace,
                                  DataSetModel targetModel,
                                  IObjectTracker libraryObjectSpace,
                                  Entity sourceEntity,
                                  Action<INamedEntity> presentationSync)
        {

        }
        #endregion

        #region ISyncronizable Members

        public void SyncFrom(IObjectTracker targetObjectSpace,
                              DataSetModel targetDatasetModel,
                              IObjectTracker libraryObjectSpace,
                              Entity sourceEntity,
                              Action<INamedEntity> presentationSync)
        {
            // Like the filter version, this does nothing unless the source is a DTMFilterGroup and
            // the target model is a DTMFilterGroupModel.
            DTMFilterGroup sourceGroup = sourceEntity as DTMFilterGroup;
            if (sourceGroup == null)
                return;

            DTMFilterGroupModel targetModel = targetDatasetModel as DTMFilterGroupModel;
            if (targetModel == null) return;

            this.m_presentationSync = presentationSync;  // switch on presentation of messanges to the UI
            try
            {
                // Current Copy
                this.CopiedName = sourceGroup.Name;

                // The description is read from the source's field directly. Each library filter is
                // then mapped to a filter in the target model by name.
                this.Description = sourceGroup.m_description;
                foreach (DTMFilter sourceFilter in sourceGroup.FilterList)
                {
                    DTMFilter filter = this.GetFilterFromCurrentModelOrCreate(sourceFilter,  targetModel);
                    if (filter != null)
                    {
                        // The filter and the whole filter name set are persisted in the target
                        // object space once for each filter in the source list.
                        targetObjectSpace.PersistChanges(filter);
                        targetObjectSpace.PersistChanges(targetModel.FilterNameSet);

                        // The check stops a repeated sync from adding a filter twice. Filters
                        // already in this group but absent from the source are kept.
                        if (!this.FilterList.Contains(filter))
                            this.FilterList.Add(filter);
                    }
                }

                this.OnSyncFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceEntity, presentationSync);
            }
            finally
            {
                this.m_presentationSync = null;
            }
        }
        #endregion

        /// <summary>
        /// Returns an existing filter of the same name as it is, without copying library values
        /// into it. Otherwise it creates a filter, fills it from the library filter through Copy
        /// and adds it under the library name. If the existing entry is not a DTMFilter, the result
        /// is null and the caller skips it.
        /// </summary>
        private DTMFilter GetFilterFromCurrentModelOrCreate(DTMFilter filter, DTMFilterGroupModel targetModel)
        {
            DTMFilter targetFilter = null;
            if (targetModel.FilterNameSet.ExistName(filter.Name))
            {
                targetFilter = targetModel.FilterNameSet.Get(filter.Name) as DTMFilter;
            }
            else
            {
                // Create New One
                targetFilter = new DTMFilter(filter.Description, SurfaceFeatureType.BreakLine);
                filter.Copy(targetFilter);
                targetModel.FilterNameSet.Add(filter.Name, targetFilter);
            }
            return targetFilter;
        }
    }

    /// <summary>
    /// A group name set whose groups come from DTMFilterGroupFactory.
    /// </summary>
    public class DTMFilterGroupNameSet : FilterGroupNameSet 
    {
		protected DTMFilterGroupNameSet()
			:base()
		{ }

		internal static DTMFilterGroupNameSet Create() 
		{
			return new DTMFilterGroupNameSet();
		}

        public override INamedEntityFactory GetFilterGroupFactory()
        {
            return DTMFilterGroupFactory.Instance;
        }
    }

}
