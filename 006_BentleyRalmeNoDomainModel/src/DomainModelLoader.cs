using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.Logging;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.RalmeNo.DomainModel
{
    /// <summary>
    ///Model Persistence ECBinder.
    /// </summary>
    public abstract class ModelPersistenceECBinder
    {
        /// <summary>
        /// Tells the ECBinder something needs to be done to setup and initialize in some way.
        /// </summary>
        protected abstract void Initialize();

        /// <summary>
        /// Tells the ECBinder to Register Schemas.
        /// </summary>
        /// <param name="schemas"></param>
        protected abstract void RegisterSchemas(IEnumerable<IECSchema> schemas);

        /// <summary>
        /// Tells the ECBinder to release all resources and mark the DLL for unloading.
        /// </summary>
        protected abstract void OnUnload();

        /// <summary>
        /// Begins initialize, internal call to Initialize()
        /// </summary>
        internal void InitializeInternal()
        {
            this.Initialize();
        }

        /// <summary>
        /// Registers the Schema, internal call to RegisterSchemas()
        /// </summary>
        /// <param name="schemas"></param>
        internal void RegisterSchemasInternal(IEnumerable<IECSchema> schemas)
        {
            this.RegisterSchemas(schemas);
        }

        /// <summary>
        /// Releases resources, related to OnUnload()
        /// </summary>
        internal void OnUnloadInternal()
        {
            this.OnUnload();
        }
    }

    /// <summary>
    /// Base class for Schema class specifics.
    /// </summary>
    public abstract class DomainSchemaBuilder
    {
        /// <summary>
        /// Static and only appended to, so prefixes collect across all builders for the life of the
        /// process. Duplicates are skipped.
        /// </summary>
        private static IList<string> s_prefixes = new List<string>();

        /// <summary>
        ///     Populates the model with types.
        /// </summary>
        protected internal abstract void PopulateSchema(bool notCached);

        /// <summary>
        /// </summary>
        /// <param name="schemaName"></param>
        /// <param name="versionMajor"></param>
        /// <param name="versionMinor"></param>
        /// <param name="schemaRevision"></param>
        protected DomainSchemaBuilder(string schemaName, int versionMajor, int versionMinor, SchemaRevision schemaRevision)
        : this(schemaName, versionMajor, versionMinor, schemaRevision, ExtractPrefix(schemaName))
        {
        }

        /// <summary>
        /// Constructor of Schema class.
        /// </summary>
        /// <param name="schemaName">Name of Schema</param>
        /// <param name="versionMajor">Major Version</param>
        /// <param name="versionMinor">Minor Version</param>
        /// <param name="schemaRevision">Revision</param>
        /// <param name="namespacePrefix">Part of Namespace that specifies what Type belongs to</param>
        protected DomainSchemaBuilder(string schemaName, int versionMajor, int versionMinor, SchemaRevision schemaRevision, string namespacePrefix)
        {
            if (!s_prefixes.Contains(namespacePrefix))
            {
                s_prefixes.Add(namespacePrefix);
            }

            // The schema and its revision and custom attributes are set here, so Schema is
            // available as soon as the constructor returns; DomainModelLoader's constructor reads
            // Schema.Name from it.
            this.Schema = new ModelLightweightSchema(schemaName, versionMajor, versionMinor, namespacePrefix);
            ECHelpers.SetSchemaRevisionNumber(this.Schema, schemaRevision.Revision, schemaRevision.Subrevision, this);
            ECHelpers.SetBentleySchemaCustomAttributes(this.Schema, true, false);
        }

        /// <summary>
        /// Schema Revision class.
        /// </summary>
        public class SchemaRevision
        {
            /// <summary>
            /// Schema Revision.
            /// </summary>
            /// <param name="revision">Table Revision.</param>
            /// <param name="subrevision">Revision of some feature.</param>
            public SchemaRevision(int revision, int subrevision)
            {
                this.Revision = revision;
                this.Subrevision = subrevision;
            }

            /// <summary>
            /// Table Revision.
            /// </summary>
            public int Revision { get; }

            /// <summary>
            /// Revision of some feature.
            /// </summary>
            public int Subrevision { get; }
        }
        
        /// <summary>
        /// Schema object
        /// </summary>
        protected internal ModelLightweightSchema Schema { get; }

        /// <summary>
        /// Keeps only the uppercase letters and lowercases them; for example, "RoadDesignModel"
        /// gives "rdm". A name with no capitals gives an empty prefix, so different schemas can
        /// share a prefix.
        /// </summary>
        private static string ExtractPrefix(string fullName)
        {
            var charsInFullNameList = new List<char>();
            foreach (var c in fullName.ToCharArray())
            {
                if (char.IsUpper(c))
                {
                    charsInFullNameList.Add(c);
                }
            }
            return (new string(charsInFullNameList.ToArray())).ToLower();
        }
    }

    /// <summary>
    ///     Represents a loader for a RalmeNo Domain Model.
    /// </summary>
    public abstract class DomainModelLoader
    {
        private IList<PluginAssembly> m_referencedModels;
        private IList<PluginAssembly> m_ignoreReference = new List<PluginAssembly>();
        /// <summary>
        /// Keyed by schema name. Two builders with the same schema name make the constructor throw
        /// ArgumentException.
        /// </summary>
        private IDictionary<string, IECSchema> m_schemas = new Dictionary<string, IECSchema>();
        private List<DomainSchemaBuilder> m_builders = new List<DomainSchemaBuilder>();
        /// <summary>
        /// Static, so it is shared by every loader in the process. It holds each schema added by
        /// Initialize until Reset clears it.
        /// </summary>
        private static IDictionary<string, IECSchema> s_schemas = new Dictionary<string, IECSchema>();

        /// <summary>
        /// Constructor that takes the model loader builders of its dependent models
        /// </summary>
        /// <param name="schemaBuilders"></param>
        protected DomainModelLoader(IEnumerable<DomainSchemaBuilder> schemaBuilders)
        {
            m_builders.AddRange(schemaBuilders);
            foreach (var s in m_builders)
            {
                m_schemas.Add(s.Schema.Name, s.Schema);
            }
        }

        /// <summary>
        /// Gets Schema String specific to this DomainModelLoader file.
        /// </summary>
        /// <typeparam name="T">The DomainSchemaBuilder</typeparam>
        /// <returns>the ModelLightweightSchema context.</returns>
        public ModelLightweightSchema GetSchema<T>() where T : DomainSchemaBuilder
        {
            foreach (var builder in m_builders)
            {
                // Matches the exact runtime type; a builder that derives from T is not returned.
                if (builder.GetType() == typeof(T))
                {
                    return builder.Schema;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns null when no schema has that name.
        /// </summary>
        internal static IECSchema GetSchemaFullName(string name)
        {
            IECSchema ecSchema;
            s_schemas.TryGetValue(name, out ecSchema);
            return ecSchema;
        }

        /// <summary>
        ///     Gets all the schemas registered with the application for the API client to use
        /// </summary>
        public static IEnumerable<IECSchema> AllLoadedSchemas
        {
            get
            {
                return s_schemas.Values;
            }
        }

        /// <summary>
        /// Clears schema cache.  This method is for testing purposes.
        /// </summary>
        internal static void Reset()
        {
            s_schemas.Clear();
        }

        private void Register()
        {
            // A binder registered for this concrete loader type is tried first; the generic binder
            // registered for DomainModelLoader is used only if none is found.
            object plugInClass = PlugInManager.Instance.LoadPlugInClass(typeof(ModelPersistenceECBinderLoaderAttribute), "ModelNames", this.GetType());

            if (plugInClass == null)
            {
                plugInClass = PlugInManager.Instance.LoadPlugInClass(typeof(ModelPersistenceECBinderLoaderAttribute), "ModelNames", typeof(DomainModelLoader));
            }

            ModelPersistenceECBinder binder = plugInClass as ModelPersistenceECBinder;
            // If no binder plug-in is found, or the plug-in is not a ModelPersistenceECBinder,
            // schemas are silently left unregistered.
            if (binder != null)
            {
                binder.RegisterSchemasInternal(Schemas);
            }
        }

        /// <summary>
        /// Resets self.
        /// </summary>
        protected void ResetSchemas()
        {
            foreach (var ecSchema in Schemas)
            {
                (ecSchema as ModelLightweightSchema).Reset();
            }
            // After the schemas are reset, they are handed to the binder again so the persistence
            // layer sees the reset state.
            Register();
        }

        /// <summary>
        ///     Gets the schema(s) associated with this Model
        /// </summary>
        public IEnumerable<IECSchema> Schemas
        {
            get
            {
                return m_schemas.Values;
            }
        }

        /// <summary>
        ///     Initializes the model.
        /// </summary>
        internal void Initialize(bool notCached)
        {
            // Each builder populates its schema before it is published to the static cache, so
            // AllLoadedSchemas only exposes populated schemas.
            foreach (var schemaBuilder in m_builders)
            {
                schemaBuilder.PopulateSchema(notCached);
                // Dictionary.Add throws ArgumentException if a schema with this name is already
                // cached. This happens if the same model initializes twice without Reset, or if
                // two loaders share a schema name.
                s_schemas.Add(schemaBuilder.Schema.Name, schemaBuilder.Schema);
            }
        }

        /// <summary>
        /// Many of the dependent DLLS under the "Assistance" directory may also have dependent DLLs that should not be loaded again.
        /// If this DomainModelLoader has dependent models that will alreayd be loaded by dependent DLLs, those DLLs need to be called out via this method.
        /// Otherwise the DomainModelLoader framework will try and load schemas that have already been loaded, producing a
        /// "there is already a schema with that name loaded" failure.
        /// </summary>
        /// <param name="assemblyRefToIgnore"></param>
        protected void AddReferenceToIgnore(AssemblyName assemblyRefToIgnore)
        {
            m_ignoreReference.Add(new PluginAssembly(assemblyRefToIgnore));
        }

        /// <summary>
        /// Assembly representation
        /// </summary>
        public PluginAssembly ModelName
        {
            get
            {
                return new PluginAssembly(this.GetType().Assembly.GetName());
            }
        }

        internal IEnumerable<PluginAssembly> GetReferencedModels()
        {
            // Computed once and cached; AddReferenceToIgnore calls made after this first call have
            // no effect.
            if (m_referencedModels == null)
            {
                m_referencedModels = new List<PluginAssembly>();
                foreach (AssemblyName assemblyName in this.GetType().Assembly.GetReferencedAssemblies())
                {
                    var assembly = new PluginAssembly(assemblyName);

                    // Only references that host a ModelLoaderAttribute plug-in count as dependent
                    // models; other references are skipped.
                    if (!m_ignoreReference.Contains(assembly) && PlugInManager.Instance.PlugInExists(assembly, typeof(ModelLoaderAttribute)))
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
            DomainModelManager.Instance.LoadModel(this, notCached);
        }

        /// <summary>
        /// Sends request to load model with Presentation.
        /// </summary>
        /// <param name="notCached">If true, forcibly rebuilds model.</param>
        public void LoadWithPresentation(bool notCached = false)
        {
            DomainModelManager.Instance.LoadModelWithPresentation(this, notCached);
        }
    }
}
