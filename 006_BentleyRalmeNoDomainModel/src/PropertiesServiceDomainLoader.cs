using Bentley.RalmeNo.Objects;
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.RalmeNo.DomainModel
{
    /// <summary>
    /// Loader for Properties service
    /// </summary>
    public abstract class PropertiesServiceDomainLoader
    {
        private IList<PluginAssembly> m_referencedModels;
        /// <summary>
        /// Filled by derived constructors through AddReferenceToIgnore; it must be filled before
        /// the first GetReferencedModels call, because that result is cached.
        /// </summary>
        private IList<PluginAssembly> m_ignoreReference = new List<PluginAssembly>();
        private List<PropertiesServiceDomainLoader> m_builders = new List<PropertiesServiceDomainLoader>();

        /// <summary>
        /// Constructor that takes the PropertiesServiceLoader builders of its dependent models
        /// </summary>
        /// <param name="schemaBuilders"></param>
        protected PropertiesServiceDomainLoader(IEnumerable<PropertiesServiceDomainLoader> schemaBuilders)
        {
            m_builders.AddRange(schemaBuilders);
        }

        /// <summary>
        /// Protected constructor.
        /// </summary>
        protected PropertiesServiceDomainLoader()
        {
        }

        /// <summary>
        /// Many of the dependent DLLS under the "Assistance" directory may also have dependent DLLs that should not be loaded again.
        /// If this PropertiesServiceLoader has dependent models that will alreayd be loaded by dependent DLLs, those DLLs need to be called out via this method.
        /// Otherwise the PropertiesServiceLoader framework will try and load schemas that have already been loaded, producing a
        /// "there is already a schema with that name loaded" failure.
        /// </summary>
        /// <param name="assemblyRefToIgnore"></param>
        protected void AddReferenceToIgnore(AssemblyName assemblyRefToIgnore)
        {
            // Matching in GetReferencedModels uses List.Contains, so this only excludes a
            // reference if PluginAssembly equality matches the referenced AssemblyName.
            m_ignoreReference.Add(new PluginAssembly(assemblyRefToIgnore));
        }

        /// <summary>
        /// Assembly representation of the PropertiesServiceLoader
        /// </summary>
        public PluginAssembly ModelName
        {
            get
            {
                // A new PluginAssembly is built on every call, so comparisons against it depend on
                // PluginAssembly equality rather than reference identity.
                return new PluginAssembly(this.GetType().Assembly.GetName());
            }
        }

        internal IEnumerable<PluginAssembly> GetReferencedModels()
        {
            // Computed once and cached; references ignored after this first call are not removed
            // from the cached list.
            if (m_referencedModels == null)
            {
                m_referencedModels = new List<PluginAssembly>();
                foreach (AssemblyName assemblyName in this.GetType().Assembly.GetReferencedAssemblies())
                {
                    var assembly = new PluginAssembly(assemblyName);

                    // Only references that host a PropertiesServiceLoaderAttribute plug-in count
                    // as dependent models; other references such as framework assemblies are
                    // skipped.
                    if (!m_ignoreReference.Contains(assembly) && PlugInManager.Instance.PlugInExists(assembly, typeof(PropertiesServiceLoaderAttribute)))
                    {
                        m_referencedModels.Add(assembly);
                    }
                }
            }

            return m_referencedModels;
        }

        /// <summary>
        /// Sends request to load model.
        /// </summary>
        /// <param name="notCached">If true, forcibly rebuilds model.</param>
        public void Load(bool notCached = false)
        {
            PropertiesServiceDomainManager.Instance.LoadModel(this, notCached);
        }

        /// <summary>
        /// Sends request to load model with Presentation.
        /// </summary>
        /// <param name="notCached">If true, forcibly rebuilds model.</param>
        public void LoadWithPresentation(bool notCached = false)
        {
            PropertiesServiceDomainManager.Instance.LoadModelWithPresentation(this, notCached);
        }
    }
}
