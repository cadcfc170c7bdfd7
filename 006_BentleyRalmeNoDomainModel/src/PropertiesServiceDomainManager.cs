using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.RalmeNo.DomainModel
{
    #region PropertiesServiceDomainManager class
    /// <summary>
    /// PropertiesServiceDomainManager controls the lifetime of ModelLoaders.
    /// </summary>
    public sealed class PropertiesServiceDomainManager
    {
        #region Attributes
        /// <summary>
        /// Created on first read of Instance and kept until the process ends; Reset clears its
        /// state but keeps the object.
        /// </summary>
        private static PropertiesServiceDomainManager s_instance;
        /// <summary>
        /// Models that finished InitializeModel, keyed by ModelName. A model found here is never
        /// initialized again until Reset.
        /// </summary>
        private IDictionary<PluginAssembly, PropertiesServiceDomainLoader> m_loadedPropertiesServices = new Dictionary<PluginAssembly, PropertiesServiceDomainLoader>();
        private IList<PluginAssembly> m_loadedPresentations = new List<PluginAssembly>();
        /// <summary>
        /// Extension names found for each model. A key here means discovery already ran for that
        /// model, even if its list is empty.
        /// </summary>
        private IDictionary<PluginAssembly, IList<PluginAssembly>> m_modelExtensions = new Dictionary<PluginAssembly, IList<PluginAssembly>>();
        #endregion

        #region Constructors
        private PropertiesServiceDomainManager()
        {
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the singleton instance.
        /// </summary>
        public static PropertiesServiceDomainManager Instance
        {
            get
            {
                if (null == s_instance)
                    {
                    s_instance = new PropertiesServiceDomainManager();
                    }
                return s_instance;
            }
        }

        #endregion

        #region Private methods
        /// <summary>
        /// Load all model extensions declared with the ModelLoaderAttribute
        /// </summary>
        /// <param name="loaderPlugin"></param>
        /// <param name="discoveredModels"></param>
        private void LoadModelExtensionsManaged(PropertiesServiceDomainLoader loaderPlugin, IDictionary<PluginAssembly, PropertiesServiceDomainLoader> discoveredModels)
            {
            // Discovery runs once per model until Reset; an empty list still counts as done.
            if (m_modelExtensions.ContainsKey(loaderPlugin.ModelName))
                {
                return;
                }
            // Extension loaders declare the type of the loader they extend under "ModelName", so
            // the lookup is by loaderPlugin's concrete type.
            System.Object[] plugins = PlugInManager.Instance.LoadPlugInClasses(typeof(PropertiesServiceExtensionLoaderAttribute), "ModelName", loaderPlugin.GetType());
            List<PluginAssembly> modelExtensionNames = new List<PluginAssembly>();

            foreach (System.Object plugin in plugins)
                {
                PropertiesServiceDomainLoader modelLoader = plugin as PropertiesServiceDomainLoader;
                // Initialize child if not found
                if (null == modelLoader)
                    throw new Exception("ModelExtensionLoaderAttribute found on a class that is not for a ModelLoader");
                
                // Don't allow declaring a ModelLoader as an extension of itself - it would not end well
                if (modelLoader == loaderPlugin)
                    throw new Exception("PropertiesServiceDomainLoader cannot be declared as an extension of itself!");

                // Initialize if not already initialized.  It is safe to load the extended models because this loader is not in the discoveredModels
                if (!discoveredModels.ContainsKey(modelLoader.ModelName) && !m_loadedPropertiesServices.ContainsKey(modelLoader.ModelName))
                    InitializeModelManaged(modelLoader, discoveredModels);

                // Cache dependency
                modelExtensionNames.Add(modelLoader.ModelName);
                }

            // Recorded only after every extension was initialized. An exception in the loop leaves
            // no entry, so the next load searches again.
            m_modelExtensions.Add(loaderPlugin.ModelName, modelExtensionNames);
            }

        /// <summary>
        /// Initialize the model, this sets up the initial heavyweight schema for final processing.
        /// </summary>
        /// <param name="modelLoader">The model to load</param>
        private void InitializeModelManaged(PropertiesServiceDomainLoader modelLoader, IDictionary<PluginAssembly, PropertiesServiceDomainLoader> discoveredModels)
            {
            // A reference already in discoveredModels is skipped, which stops reference cycles
            // within one load.
            foreach (PluginAssembly referenceModelName in modelLoader.GetReferencedModels())
                {
                if (!discoveredModels.ContainsKey(referenceModelName))
                    {
                    // Returns the loader from discoveredModels or from the loaded set if present;
                    // it creates and adds a new one only otherwise.
                    PropertiesServiceDomainLoader referenceModel = LoadModel(referenceModelName, discoveredModels);

                    // Verify that we found this reference
                    if (null == referenceModel)
                        throw new System.Exception(string.Format("Referenced Model '{0}' not found for Model '{1}'",
                            referenceModelName, modelLoader.ModelName));
                    }
                }

            // A reference chain may already have added this model, so it is added only once.
            if (!discoveredModels.ContainsKey(modelLoader.ModelName))
                {
                // This model has never been initialized before
                discoveredModels.Add(modelLoader.ModelName, modelLoader);

                // Load model extensions for this model
                LoadModelExtensionsManaged(modelLoader, discoveredModels);
                }
            }

        /// <summary>
        /// Initializes a Model, it is an error to initialize the same model more than once.  This method will attempt to initialize all
        /// referenced models as well.
        /// </summary>
        /// <param name="modelLoader">The model to load</param>
        private void InitializeModel(PropertiesServiceDomainLoader modelLoader, bool notCached)
            {
            #region Managed Code
            // Initialize the model and all referenced models.
            IDictionary<PluginAssembly, PropertiesServiceDomainLoader> discoveredModels = new Dictionary<PluginAssembly, PropertiesServiceDomainLoader>();
            // Fills discoveredModels with this model, its references and its extensions, before
            // anything is committed.
            InitializeModelManaged(modelLoader, discoveredModels);
            #endregion

            #region Unmanaged Code
            foreach (PropertiesServiceDomainLoader discoveredModel in discoveredModels.Values)
                {
                // Dictionary.Add throws ArgumentException if a discovered name is already loaded.
                m_loadedPropertiesServices.Add(discoveredModel.ModelName, discoveredModel);
                }
            #endregion
            }

        /// <summary>
        /// Precondition: the model must have been loaded. Both indexers throw KeyNotFoundException
        /// if its extension list or an extension loader is missing.
        /// </summary>
        private void LoadModelExtensionsPresentation(PropertiesServiceDomainLoader loader)
            {

            foreach (PluginAssembly modelName in m_modelExtensions[loader.ModelName])
                {
                // For Presentation there are no declared extensions, PresentationHandler extensions are handled through Factories
                PropertiesServiceDomainLoader childLoader = m_loadedPropertiesServices[modelName];

                // Load the presentation dll for this model
                LoadModelPresentation(childLoader);
                }
            }

        /// <summary>
        /// Only Load PresentationHandlers for models that have been initialized
        /// Verify that all plugged in Extensions point to an initialized model
        /// </summary>
        /// <param name="modelLoader">The model to initialize Presentation objects</param>
        private void InitializeModelPresentation(PropertiesServiceDomainLoader modelLoader)
            {
            // References that are not loaded are skipped without error.
            foreach (PluginAssembly referenceModel in modelLoader.GetReferencedModels())
                {
                PropertiesServiceDomainLoader foundModel;
                if (m_loadedPropertiesServices.TryGetValue(referenceModel, out foundModel))
                    {
                    LoadModelPresentation(foundModel);
                    }
                }

            // Load Presentation dll's for extension - Only Presentation dll's should be extensions
            // Allow extensions to load after the Reference loads so that any extension can call common code
            LoadModelExtensionsPresentation(modelLoader);
            }
        #endregion

        #region Public methods
        /// <summary>
        /// Reset presentations and models
        /// </summary>
        public void Reset()
            {
            // After these three are cleared, the next LoadModel repeats reference and extension
            // discovery from scratch.
            m_loadedPropertiesServices.Clear();
            m_loadedPresentations.Clear();
            m_modelExtensions.Clear();
            }
        /// <summary>
        /// Loads a model, schema, class.
        /// </summary>
        internal void LoadModel(PropertiesServiceDomainLoader modelLoader, bool notCached = false)
            {
            // A second call for an already loaded model does nothing.
            if (!m_loadedPropertiesServices.ContainsKey(modelLoader.ModelName))
                {
                // find models that it references
                InitializeModel(modelLoader, notCached);
                }
            }

        /// <summary>
        /// Loads a specific presentation for a model.  EG - ComponentView.dll
        /// </summary>
        internal void LoadModelWithPresentation(PropertiesServiceDomainLoader loader, bool notCached = false)
            {
            // Must come first. Presentation loading indexes m_modelExtensions and the loaded set,
            // which only LoadModel fills.
            LoadModel(loader, notCached);
            LoadModelPresentation(loader);
            }
        #endregion

        # region Methods

        /// <summary>
        /// Looks in the current batch first, then in committed models. Only a loader found in
        /// neither is created. Its own references are not walked here.
        /// </summary>
        private PropertiesServiceDomainLoader LoadModel(PluginAssembly loaderPlugin, IDictionary<PluginAssembly, PropertiesServiceDomainLoader> discoveredModels)
            {
            PropertiesServiceDomainLoader modelLoader;
            if (!discoveredModels.TryGetValue(loaderPlugin, out modelLoader) && !m_loadedPropertiesServices.TryGetValue(loaderPlugin, out modelLoader))
                {
                modelLoader = PlugInManager.Instance.LoadPlugInClass(loaderPlugin, typeof(PropertiesServiceLoaderAttribute)) as PropertiesServiceDomainLoader;
                if (modelLoader == null)
                    throw new Exception("ModelLoaderAttribute found on a class that is not derived from ModelLoader");

                // Add to discovered models to prevent recursion when processing reference models
                discoveredModels.Add(modelLoader.ModelName, modelLoader);
                // Load Extensions for the Model (unless already loaded).
                LoadModelExtensionsManaged(modelLoader, discoveredModels);
                }

            return modelLoader;
            }

        private void LoadModelPresentation(PropertiesServiceDomainLoader modelLoader)
            {
            // Skips the call for any model already listed in m_loadedPresentations.
            if (!m_loadedPresentations.Contains(modelLoader.ModelName))
                {
                m_loadedPresentations.Add(modelLoader.ModelName);
                InitializeModelPresentation(modelLoader);
                }
            }
        #endregion
        }
    #endregion PropertiesServiceDomainManager class
    }
