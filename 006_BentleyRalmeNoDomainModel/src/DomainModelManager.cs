using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Presentation;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.Logging;
using Bentley.ECSystem.Logging;

namespace Bentley.RalmeNo.DomainModel
    {
    #region DomainModelManager class
    /// <summary>
    /// DomainModelManager controls the lifetime of ModelLoaders.  Most DomainModel 
    /// initialization will take place during the first call to LoadModel on DomainModelManager.
    /// 
    /// Initializing this at startup time isn't always practical, but can speed up the startup of some applications.
    /// </summary>
    public sealed class DomainModelManager : IECSchemaLocater
        {

        #region Attributes
        /// <summary>
        /// Created on first read of Instance. Creating it also registers the schema locater and
        /// initializes RepositoryConnectionManager.
        /// </summary>
        private static DomainModelManager s_instance;
        /// <summary>
        /// Models are added only in the last pass of InitializeModel, after their schemas were
        /// built, updated and offered to a binder.
        /// </summary>
        private IDictionary<PluginAssembly, DomainModelLoader> m_loadedModels = new Dictionary<PluginAssembly, DomainModelLoader>();
        private IList<PluginAssembly> m_loadedPresentations = new List<PluginAssembly>();
        private IDictionary<PluginAssembly, IList<PluginAssembly>> m_modelExtensions = new Dictionary<PluginAssembly, IList<PluginAssembly>>();
        private HashSet<PluginAssembly> m_locatingModels = new HashSet<PluginAssembly>();
        /// <summary>
        /// Binders that have been initialized. Reset calls OnUnloadInternal on each of them before
        /// clearing the list.
        /// </summary>
        private IList<ModelPersistenceECBinder> m_ecPersistenceBinders = new List<ModelPersistenceECBinder>();
        private static ILogger s_logger;
        #endregion

        #region Constructors

        /// <summary>
        /// Private constructor required by singleton.
        /// </summary>
        private DomainModelManager ()
            {
            // Load any Schemas referenced as Natives
            ECObjects.ECObjects.AddSchemaLocater (this);

            // Runs once, inside the singleton constructor, on the first access to Instance.
            RepositoryConnectionManager.Instance.Initialize (RuleManager.Instance);
            }

        #endregion

        #region Properties
        /// <summary>
        /// Gets the singleton instance.
        /// </summary>
        public static DomainModelManager Instance
            {
            get
                {
                if (null == s_instance)
                    {
                    s_instance = new DomainModelManager ();
                    }
                return s_instance;
                }
            }


        /// <summary>
        /// Created on first use under a fixed category name.
        /// </summary>
        private static ILogger Logger
            {
            get
                {
                if (null == s_logger)
                    {
                    s_logger = LoggerManager.CreateLogger ("Civil.DomainModel.DomainModelManager");
                    }

                return s_logger;
                }
            }

        #endregion

        #region Private methods
        /// <summary>
        /// Load all model extensions declared with the ModelLoaderAttribute
        /// </summary>
        /// <param name="loaderPlugin"></param>
        /// <param name="discoveredModels"></param>
        private void LoadModelExtensionsManaged (DomainModelLoader loaderPlugin, IDictionary<PluginAssembly, DomainModelLoader> discoveredModels)
            {
            // Discovery runs once per model until Reset; an empty list still counts as done.
            if (m_modelExtensions.ContainsKey(loaderPlugin.ModelName))
                {
                // Extensions already loaded
                return;
                }

            Logger.message (SEVERITY.LOG_DEBUG, "Locating Extensions For '{0}'", new object[] { loaderPlugin.ModelName.Name });
            // Extension loaders declare the type of the loader they extend under "ModelName", so
            // the lookup is by this loader's concrete type.
            System.Object[] plugins = PlugInManager.Instance.LoadPlugInClasses(typeof (ModelExtensionLoaderAttribute), "ModelName", loaderPlugin.GetType ());
            List<PluginAssembly> modelExtensionNames = new List<PluginAssembly>();

            foreach (System.Object plugin in plugins)
                {
                DomainModelLoader modelLoader = plugin as DomainModelLoader;
                // Initialize child if not found
                if (null == modelLoader)
                    throw new Exception ("    ModelExtensionLoaderAttribute found on a class that is not for a ModelLoader");

                // Don't allow declaring a ModelLoader as an extension of itself - it would not end well
                if (modelLoader == loaderPlugin)
                    throw new Exception ("    DomainModelLoader cannot be declared as an extension of itself!");

                Logger.message (SEVERITY.LOG_DEBUG, "    Extension Located '{0}'", new object[] { modelLoader.ModelName.Name });

                // Initialize if not already initialized.  It is safe to load the extended models because this loader is not in the discoveredModels
                if (!discoveredModels.ContainsKey(modelLoader.ModelName) && !m_loadedModels.ContainsKey(modelLoader.ModelName))
                    InitializeModelManaged (modelLoader, discoveredModels);

                // Cache dependency
                modelExtensionNames.Add (modelLoader.ModelName);
                }

            // Recorded only after every extension was initialized. If one throws, nothing is
            // stored and the next load searches again.
            m_modelExtensions.Add (loaderPlugin.ModelName, modelExtensionNames);
            Logger.message (SEVERITY.LOG_DEBUG, "    Finished Locating Extensions For '{0}'", new object[] { loaderPlugin.ModelName.Name });
            }

        /// <summary>
        /// Initialize the model, this sets up the initial heavyweight schema for final processing.
        /// </summary>
        /// <param name="modelLoader">The model to load</param>
        private void InitializeModelManaged (DomainModelLoader modelLoader, IDictionary<PluginAssembly, DomainModelLoader> discoveredModels)
            {
            Logger.message(SEVERITY.LOG_DEBUG, "InitializeModelManaged '{0}'", new object[] { modelLoader.ModelName.Name });
            // Load references first
            LocateReferenceModels(modelLoader, discoveredModels);

            // Locating references may already have added this model through a cycle, so it is
            // added only once.
            if (!discoveredModels.ContainsKey (modelLoader.ModelName))
                {
                Logger.message(SEVERITY.LOG_DEBUG, "    discoveredModels.Add('{0}')", new object[] { modelLoader.ModelName.Name });
                // This model has never been initialized before
                discoveredModels.Add (modelLoader.ModelName, modelLoader);

                // Load model extensions for this model
                LoadModelExtensionsManaged (modelLoader, discoveredModels);
                }
            Logger.message(SEVERITY.LOG_DEBUG, "    Finished InitializeModelManaged '{0}'", new object[] { modelLoader.ModelName.Name });
            }

        /// <summary>
        /// Every reference ends up in discoveredModels or is already committed. A committed one is
        /// returned by LoadModel without being added, so it is not initialized again.
        /// </summary>
        private void LocateReferenceModels(DomainModelLoader modelLoader, IDictionary<PluginAssembly, DomainModelLoader> discoveredModels)
            {
            Logger.message (SEVERITY.LOG_DEBUG, "LocateReferenceModels '{0}'", new object[] { modelLoader.ModelName.Name });
            m_locatingModels.Add (modelLoader.ModelName);
            foreach (PluginAssembly referenceModelName in modelLoader.GetReferencedModels())
                {
                Logger.message (SEVERITY.LOG_DEBUG, "    ReferenceModel located '{0}'", new object[] { referenceModelName.Name });
                // A reference already in the batch, or whose references are being located, is skipped, which stops reference cycles.
                if (!discoveredModels.ContainsKey(referenceModelName) && !m_locatingModels.Contains(referenceModelName))
                    {
                    DomainModelLoader referenceModel = LoadModel (referenceModelName, discoveredModels);

                    // Verify that we found this reference
                    if (null == referenceModel)
                        throw new System.Exception (string.Format ("    Referenced Model '{0}' not found for Model '{1}'",
                            referenceModelName, modelLoader.ModelName));
                    }
                }
            m_locatingModels.Remove (modelLoader.ModelName);
            Logger.message(SEVERITY.LOG_DEBUG, "    Finished LocateReferenceModels '{0}'", new object[] { modelLoader.ModelName.Name });
            }


        /// <summary>
        /// Initializes a Model, it is an error to initialize the same model more than once.  This method will attempt to initialize all
        /// referenced models as well.
        /// </summary>
        /// <param name="modelLoader">The model to load</param>
        private void InitializeModel (DomainModelLoader modelLoader, bool notCached)
            {
            #region Managed Code
            // Initialize the model and all referenced models.
            IDictionary<PluginAssembly, DomainModelLoader> discoveredModels = new Dictionary<PluginAssembly, DomainModelLoader> ();
            m_locatingModels.Clear ();
            // Only fills discoveredModels; nothing is committed until the loop that registers
            // binders.
            InitializeModelManaged (modelLoader, discoveredModels);

            // Pass 1: every loader in the batch is initialized and builds its heavyweight schemas
            // before any schema is updated in pass 2.
            foreach(DomainModelLoader loader in discoveredModels.Values)
                {
                Logger.message(SEVERITY.LOG_DEBUG, "Initializing Model '{0}'", new object[] { loader.ModelName.Name });
                loader.Initialize(notCached);
                // Output Results
                foreach (IECSchema schema in loader.Schemas)
                    {
                    ModelLightweightSchema lwSchema = schema as ModelLightweightSchema;
                    if (lwSchema != null)
                        {
                        Logger.message(SEVERITY.LOG_DEBUG, "Built Schema '{0}'", new object[] { lwSchema.HeavyweightSchemaForExplicitClasses.SchemaName });
                        }
                    }
                }

            // Pass 2: each lightweight schema updates its heavyweight schema with explicit
            // classes.
            foreach(DomainModelLoader loader in discoveredModels.Values)
                {
                Logger.message(SEVERITY.LOG_DEBUG, "Initializing Part2 Model '{0}'", new object[] { loader.ModelName.Name });
                // Output Results
                foreach (IECSchema schema in loader.Schemas)
                    {
                    ModelLightweightSchema lwSchema = schema as ModelLightweightSchema;
                    if (lwSchema != null)
                        Logger.message(SEVERITY.LOG_DEBUG, "Updated Schema '{0}'", new object[] { lwSchema.UpdateHeavyweightSchemaWithExplicitClasses().SchemaName });
                    }
                }

            #endregion

            #region Unmanaged Code
            // Pass 3: binds persistence and commits each loader.
            foreach(DomainModelLoader loader in discoveredModels.Values)
                {
                Logger.message(SEVERITY.LOG_DEBUG, "Loading DgnECProvider For '{0}'", new object[] { loader.ModelName.Name });
                // Attempt to load a persistence loader for this model, if extended models are not found, check for a default binder
                object plugin = PlugInManager.Instance.LoadPlugInClass(typeof(ModelPersistenceECBinderLoaderAttribute), "ModelNames", loader.GetType ());
                if (null == plugin)
                    plugin = PlugInManager.Instance.LoadPlugInClass(typeof(ModelPersistenceECBinderLoaderAttribute), "ModelNames", typeof(DomainModelLoader));
                if (null != plugin)
                    {
                    Logger.message(SEVERITY.LOG_DEBUG, "     ModelPersistenceECBinderLoaderAttribute found - '{0}'", new object[] { plugin.GetType().Name });
                    }
                // A plugin that is not a ModelPersistenceECBinder is ignored. The model is still
                // committed without one.
                ModelPersistenceECBinder ecprovider = plugin as ModelPersistenceECBinder;
                if(ecprovider != null)
                    {
                    // A binder shared by several models is initialized once, but it registers the
                    // schemas of every model it serves.
                    if(!m_ecPersistenceBinders.Contains(ecprovider))
                        {
                        ecprovider.InitializeInternal();
                        m_ecPersistenceBinders.Add(ecprovider);
                        }
                    ecprovider.RegisterSchemasInternal(loader.Schemas);
                    }

                // models are only added if the complete process was successful
                m_loadedModels.Add (loader.ModelName, loader);
                }
            #endregion
            }

        /// <summary>
        /// Precondition: the model must have been loaded. Both indexers throw KeyNotFoundException
        /// if its extension list or an extension loader is missing.
        /// </summary>
        private void LoadModelExtensionsPresentation (DomainModelLoader loader)
            {

            foreach (PluginAssembly modelName in m_modelExtensions[loader.ModelName])
                {
                // For Presentation there are no declared extensions, ObjectPresentation extensions are handled through ObjectHandlerManager
                DomainModelLoader childLoader = m_loadedModels[modelName];

                // Load the presentation dll for this model
                LoadModelPresentation (childLoader);
                }
            }

        /// <summary>
        /// Only Load ObjectPresentations for models that have been initialized
        /// Verify that all plugged in Extensions point to an initialized model
        /// </summary>
        /// <param name="modelLoader">The model to initialize Presentation objects</param>
        private void InitializeModelPresentation (DomainModelLoader modelLoader)
            {
            // Presentations of loaded references load first. References that are not loaded are
            // skipped.
            foreach (PluginAssembly referenceModel in modelLoader.GetReferencedModels())
                {
                Logger.message(SEVERITY.LOG_DEBUG, "Reference Presentation Found '{0}'", new object[] { referenceModel.Name });
                DomainModelLoader foundModel;
                if(m_loadedModels.TryGetValue (referenceModel, out foundModel))
                    {
                    LoadModelPresentation (foundModel);
                    }
                }

            Logger.message(SEVERITY.LOG_DEBUG, "Initialize Presentation For '{0}'", new object[] { modelLoader.ModelName.Name });
            // The returned objects are not kept; creating the presentation plug-ins is the
            // whole effect.
            PlugInManager.Instance.LoadPlugInClasses (typeof (ModelPresentationLoaderAttribute), "ModelName", modelLoader.GetType ());

            // Allow extensions to load after the Reference loads so that any extension can call common code
            LoadModelExtensionsPresentation (modelLoader);
            }
        #endregion

        #region Public methods
        /// <summary>
        /// Reset presentations and models
        /// </summary>
        public void Reset()
            {
            // The singleton and its schema locater registration stay. Only loaded state is
            // discarded, and the next LoadModel rebuilds it.
            m_loadedModels.Clear();
            m_loadedPresentations.Clear();
            m_modelExtensions.Clear();
            // Binders are unloaded before the list is cleared; after Clear they could not be
            // reached.
            foreach(ModelPersistenceECBinder ecPersistenceBinder in m_ecPersistenceBinders)
                {
                ecPersistenceBinder.OnUnloadInternal();
                }
            m_ecPersistenceBinders.Clear();
            ObjectHandlerManager.Reset();
            ModelEntityHandlerManager.Reset();
            DomainModelLoader.Reset();
            }
        /// <summary>
        /// Loads a model, schema, class.
        /// </summary>
        internal void LoadModel (DomainModelLoader modelLoader, bool notCached = false)
            {
            // A second call for an already loaded model does nothing, even if notCached is true.
            if (!m_loadedModels.ContainsKey (modelLoader.ModelName))
                {
                // find models that it references
                InitializeModel (modelLoader, notCached);
                }
            }


        /// <summary>
        /// Loads a specific presentation for a model.  EG - ComponentView.dll
        /// </summary>
        internal void LoadModelWithPresentation (DomainModelLoader loader, bool notCached = false)
            {
            // Must come first. Presentation loading indexes m_modelExtensions and m_loadedModels,
            // which only LoadModel fills.
            LoadModel (loader, notCached);
            LoadModelPresentation (loader);
            }
        #endregion

        #region Methods
        /// <summary>
        /// Traverses the ModelLoaders to see if it provides a schema that extends the specified DomainSchemaBuilder
        /// </summary>
        public ModelLightweightSchema GetSchema<T>() where T:DomainSchemaBuilder
            {
            // Returns the first match in the committed models. Returns null when no model is
            // loaded or none provides T.
            foreach (DomainModelLoader loader in m_loadedModels.Values)
                {
                ModelLightweightSchema schema = loader.GetSchema<T>();
                if (null != schema)
                    return schema;
                }

            return null;
            }

        private DomainModelLoader LoadModel (PluginAssembly loaderPlugin, IDictionary<PluginAssembly, DomainModelLoader> discoveredModels)
            {
            DomainModelLoader modelLoader;
            // Looks in the current batch first, then in committed models. Only a loader found in
            // neither is created and added.
            if (!discoveredModels.TryGetValue (loaderPlugin, out modelLoader) && !m_loadedModels.TryGetValue (loaderPlugin, out modelLoader))
                {
                Logger.message(SEVERITY.LOG_DEBUG, "Loading Model '{0}'", new object[] { loaderPlugin.Name });
                modelLoader = PlugInManager.Instance.LoadPlugInClass (loaderPlugin, typeof (ModelLoaderAttribute)) as DomainModelLoader;
                if (modelLoader == null)
                    throw new Exception ("ModelLoaderAttribute found on a class that is not derived from ModelLoader");

                // Must Locate reference models first - matching Managed Initialization process
                LocateReferenceModels (modelLoader, discoveredModels);
                Logger.message(SEVERITY.LOG_DEBUG, "discoveredModels.Add('{0}')", new object[] { modelLoader.ModelName.Name });
                // Add to discovered models to prevent recursion when processing reference models
                discoveredModels.Add (modelLoader.ModelName, modelLoader);
                // Load Extensions for the Model (unless already loaded).
                LoadModelExtensionsManaged (modelLoader, discoveredModels);
                }



            return modelLoader;
            }

        private void LoadModelPresentation (DomainModelLoader modelLoader)
            {
            if (!m_loadedPresentations.Contains (modelLoader.ModelName))
                {
                // Marked before references and extensions load, so one that leads back to this
                // model through a cycle does not load its presentation again.
                m_loadedPresentations.Add (modelLoader.ModelName);
                InitializeModelPresentation (modelLoader);
                }
            }
        #endregion

        #region IECSchemaLocater implementation
        /// <summary>
        /// The same priority is returned for every context.
        /// </summary>
        int IECSchemaLocater.GetPriority (object context)
            {
            return 1001;
            }

        IECSchema IECSchemaLocater.LocateSchema (string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType, IECSchema parentSchema, Object context)
            {
            // Looks up by name only; version, match type, parent schema and context are not used.
            return DomainModelLoader.GetSchemaFullName (schemaName);
            }
        #endregion
        }
    #endregion DomainModelManager class
    }
