using Bentley.Collections;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.Exceptions;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    ///    Base class for geometry services that dispatch requests to registered providers.
    /// </summary>
    /// <typeparam name="TServicePolicy">
    ///  The policy type exposed by the service.
    /// </typeparam>
    public abstract class ECGeometryService<TServicePolicy, TProvider> 
        where TServicePolicy : ECPolicy, new()
        where TProvider : ECProvider<TServicePolicy>
    {
        /// <summary>
        /// Keyed by ECPluginID, so there is at most one provider per plugin.
        /// </summary>
        private Dictionary<string, TProvider> m_providerMap;

        #region Constructor

        /// <summary>
        ///    Construct a new ECGeometryService 
        /// </summary>
        /// <remarks>
        ///    This will register all the providers that inherits the 
        ///    TProvider type.
        /// </remarks>
        public ECGeometryService()
        {
            m_providerMap = new Dictionary<string, TProvider>();

            // Providers are discovered through the extension directory when no list is given.
            TProvider[] providers = (TProvider[])ExtensionDirectory.GetSharedImplementationsOf(typeof(TProvider));
            // When no providers are found the constructor returns before ValidateDefaultPolicy, so
            // a service with no providers skips the default-policy check.
            if (providers == null || providers.Length == 0)
            {
                return;
            }
            foreach (TProvider provider in providers)
            {
                this.AddProvider(provider);
            }

            // Runs from the base constructor, so DefaultPolicy is read through a virtual call
            // before the derived constructor body has run; overrides must not depend on derived
            // instance state.
            ValidateDefaultPolicy();
        }

        /// <summary>
        ///    Construct a new ECGeometryService with specified set of providers
        /// </summary>
        public ECGeometryService(IList<TProvider> providers)
        {
            m_providerMap = new Dictionary<string, TProvider>();
            
            if( providers == null )
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("providers"));
            }
            
            foreach( TProvider provider in providers )
            {
                AddProvider(provider);
            }

            // Runs even for an empty list, unlike the discovery constructor.
            ValidateDefaultPolicy();
        }

        #endregion

        public string GetFilterInfoString()
        {
            string infostring = "";

            foreach (KeyValuePair<string, TProvider> kvp in m_providerMap)
            {
                // The filters are concatenated with no separator, in the map's enumeration order.
                infostring += kvp.Value.GetFileFilter();
            }

            return infostring;
        }

        /// <summary>
        ///    Adds the specified provider to the list of available providers
        /// </summary>
        public void AddProvider(TProvider provider)
        {
            if (provider == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("provider"));
            }

            string pluginID = provider.GetECPluginIdentifier().ECPluginID;

            // Registering the same instance again is allowed and has no effect; only a different
            // instance for the same plugin is rejected.
            if (m_providerMap.ContainsKey(pluginID) && m_providerMap[pluginID] != provider)
            {
                throw ThrowingPolicy.Apply(new ArgumentException(typeof(TProvider).Name +
                    " ECGeometryService can not add the specified provider because another provider is already registered for the ECPlugin " + pluginID));
            }

            // Adding to the map is not synchronised, so providers should be added before the
            // service is used from several threads.
            m_providerMap[pluginID] = provider;
        }

        /// <summary>
        ///    Gets the ECPlugin identifier of the provider registered for the given plugin.
        /// </summary>
        public virtual ECPluginIdentifier GetECPluginIdentifier(string pluginID)
        {
            if (pluginID == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("pluginID"));
            }

            TProvider provider = GetProviderInstance(pluginID);
            if (provider == null)
                return null;

            return provider.GetECPluginIdentifier();
        }

        /// <summary>
        ///   Gets the list of identifiers for the ECPlugins that are used for the
        ///   supported file formats.
        /// </summary>
        public virtual ICollection<ECPluginIdentifier> GetECPluginIdentifierCollection()
        {
            List<ECPluginIdentifier> identifiers = new List<ECPluginIdentifier>();

            foreach (TProvider provider in m_providerMap.Values)
            {
                identifiers.Add(provider.GetECPluginIdentifier());
            }

            return identifiers;
        }

        protected internal ICollection<string> FilterProviderCollection(
            IExtendedParameters extendedParameters)
        {
            ProviderFilter filter = null;

            if (extendedParameters != null)
            {
                if (NamedValueAccessor<ProviderFilter, ProviderFilter>
                    .IsContainedIn(extendedParameters))
                {
                    filter = NamedValueAccessor<ProviderFilter, ProviderFilter>
                        .GetFrom(extendedParameters);
                }
            }

            if (filter == null)
            {
                // With no ProviderFilter, the live key collection of the map is returned, so the
                // map must not change while a caller enumerates it.
                return m_providerMap.Keys;
            }

            // The filter decides both which providers are included and in what order.
            return filter.Filter(m_providerMap.Keys);
        }


        /// <summary>
        ///    Returns the actual provider instance for the given plugin identifier
        /// </summary>
        /// <remarks>
        ///    Internal because we do not want to expose the TProvider interface
        ///    outside the ECGeometryService
        /// </remarks>
        protected internal TProvider GetProviderInstance(string pluginID)
        {
            if (pluginID == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("pluginID"));
            }

            TProvider provider = default(TProvider);
            // TryGetValue leaves the default, null for a reference type, when the ID is absent;
            // callers decide whether that means throw or return null.
            m_providerMap.TryGetValue(pluginID, out provider);
            
            return provider;
        }

        /// <summary>
        /// Returns the service policy given by the provider
        /// </summary>
        /// <param name="pluginID">
        /// Identifier of the provider ECPlugin
        /// </param>
        public virtual TServicePolicy GetProviderPolicy(
            string pluginID,
            IExtendedParameters extendedParameters)
        {
            // Passing null rather than an empty array selects every assertion the policy type
            // declares.
            return GetProviderPolicy(pluginID, extendedParameters, null);
        }

        /// <summary>
        /// Gets the service policy given by the provider
        /// </summary>
        /// <param name="pluginID">
        /// Identifier of the provider ECPlugin
        /// </param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <param name="policyAssertions">
        /// The policy assertions to query. If null or empty the
        /// complete list of policy assertions is queried.
        /// Just like when you are querying a policy object you
        /// are allowed to specify additional policies which then
        /// will be stored in the policy object returned.
        /// </param>
        /// <returns>
        /// The assertions that are requested on the provider policy.
        /// <para>
        /// The assertion is not guaranteed to be bounded when supplied to this
        /// function. Also notice that not every provider might implement every
        /// assertion supported on the service policy.
        ///     If there is no policy information for a specific operation in
        /// the plugin the returning value has to be null
        /// </para>
        /// </returns>
        public virtual TServicePolicy GetProviderPolicy(
            string pluginID,
            IExtendedParameters extendedParameters,
            params string[] policyAssertions)
        {
            if (pluginID == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("pluginID"));
            }

            TProvider provider = GetProviderInstance(pluginID);
            if (provider == null)
            {
                throw ThrowingPolicy.Apply(new ProviderNotFoundException(pluginID,
                    "GetProviderPolicy failed because the specified pluginID is not registered with the service"));
            }

            ICollection<string> assertions;
            TServicePolicy policy = new TServicePolicy();
            // Null or an empty array means "all assertions", as the parameter documentation
            // says.
            if (policyAssertions == null || policyAssertions.Length == 0)
            {
                assertions = ECPolicy.GetAllPolicyAssertionNames<TServicePolicy>();
            }
            else
            {
                assertions = policyAssertions;
            }

            // The provider fills in what it knows first, and the defaults then fill only the
            // assertions it left empty.
            provider.GetProviderPolicy(policy, assertions, extendedParameters);
            FillDefaultAssertionValues(policy, assertions);

            return policy;
        }

        /// <summary>
        /// Gets the service policy given by the provider
        /// </summary>
        /// <param name="GeometryRepositoryConnection">
        /// GeometryRepositoryConnection that is queried for the policy
        /// </param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        public virtual TServicePolicy GetGeometryRepositoryConnectionPolicy(
            GeometryRepositoryConnection GeometryRepositoryConnection,
            IExtendedParameters extendedParameters)
        {
            return GetGeometryRepositoryConnectionPolicy(GeometryRepositoryConnection, extendedParameters, null);
        }

        /// <summary>
        /// Gets the service policy given by the provider
        /// </summary>
        /// <param name="GeometryRepositoryConnection">
        /// GeometryRepositoryConnection that is queried for the policy
        /// </param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <param name="policyAssertions">
        /// The policy assertions to query. If null or empty the
        /// complete list of policy assertions is queried.
        /// Just like when you are querying a policy object you
        /// are allowed to specify additional policies which then
        /// will be stored in the policy object returned.
        /// </param>
        /// <returns>
        /// The assertions that are requested on the provider policy.
        /// <para>
        /// The assertion is not guaranteed to be bounded when supplied to this
        /// function. Also notice that not every provider might implement every
        /// assertion supported on the service policy.
        /// If there is no policy information for a specific operation in
        /// the GeometryRepositoryConnection the returning value for this property has to be null
        /// </para>
        /// </returns>
        public virtual TServicePolicy GetGeometryRepositoryConnectionPolicy(
            GeometryRepositoryConnection GeometryRepositoryConnection,
            IExtendedParameters extendedParameters,
            params string[] policyAssertions)
        {
            if (GeometryRepositoryConnection == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("GeometryRepositoryConnection"));
            }

            ICollection<string> filteredProviders = FilterProviderCollection(extendedParameters);
            ICollection<string> assertions;
            TServicePolicy policy = new TServicePolicy();
            if (policyAssertions == null || policyAssertions.Length == 0)
            {
                assertions = ECPolicy.GetAllPolicyAssertionNames<TServicePolicy>();
            }
            else
            {
                assertions = policyAssertions;
            }

            // Every filtered provider writes into the same policy object, so if two providers set
            // the same assertion the one reached later in the loop decides.
            foreach (string pluginID in filteredProviders)
            {
                GetProviderInstance(pluginID).GetGeometryRepositoryConnectionPolicy(
                    policy, GeometryRepositoryConnection, assertions, extendedParameters);
            }
            // Gaps are filled from DefaultPolicy, which for the connection service refuses both
            // creating and opening.
            FillDefaultAssertionValues(policy, assertions);

            return policy;
        }

        /// <summary>
        ///    Returns the policy information for a repository, including
        ///    access rights (read only, edit) and GeometryRepositoryIdentifier type
        ///    ReadOnlyFile, EditableFile, EditableNetwork.
        /// </summary>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <returns>
        ///    The assertions that are requested on the repository version policy.
        ///    The assertion is not guaranteed to be bounded when supplied to this
        ///    function. Also notice that not every provider might implement every
        ///    assertion supported on the service policy.
        ///    If there is no policy information for a specific operation in
        ///    the Geometry the returning value for this property has to be nulllptr
        /// </returns>
        public virtual TServicePolicy GetGeometryPolicy(
            GeometryRepositoryIdentifier GeometryRepositoryIdentifier,
            IExtendedParameters extendedParameters)
        {
            return GetGeometryPolicy(GeometryRepositoryIdentifier, extendedParameters, null);
        }

        /// <summary>
        ///    Returns the policy information for a repository, including
        ///    access rights (read only, edit) and GeometryRepositoryIdentifier type
        ///    ReadOnlyFile, EditableFile, EditableNetwork. The only assertions supported
        ///    in this function are Read Write and the FileType
        /// </summary>
        /// <param name="GeometryRepositoryIdentifier">
        /// Identifier that is queried for the policy
        /// </param>
        /// <param name="extendedParameters">
        /// Extended parameters used to operate the method
        /// </param>
        /// <param name="policyAssertions">
        /// The policy assertions to query. If null or empty the
        /// complete list of policy assertions is queried.
        /// Just like when you are querying a policy object you
        /// are allowed to specify additional policies which then
        /// will be strored in the policy object returned.
        /// </param>
        /// <returns>
        ///    The assertions that are requested on the repository version policy.
        ///    The assertion is not guaranteed to be bounded when supplied to this
        ///    function. Also notice that not every provider might implement every
        ///    assertion supported on the service policy.
        /// <para>
        ///    If there is no policy information for a specific operation in
        ///    the Geometry the returning value for this property has to be nulllptr
        /// </para>
        /// </returns>
        public virtual TServicePolicy GetGeometryPolicy(
            GeometryRepositoryIdentifier GeometryRepositoryIdentifier,
            IExtendedParameters extendedParameters,
            params string[] policyAssertions)
        {
            if (GeometryRepositoryIdentifier == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("GeometryRepositoryIdentifier"));
            }

            ICollection<string> filteredProviders = FilterProviderCollection(extendedParameters);
            ICollection<string> assertions;
            TServicePolicy policy = new TServicePolicy();
            if (policyAssertions == null || policyAssertions.Length == 0)
            {
                assertions = ECPolicy.GetAllPolicyAssertionNames<TServicePolicy>();
            }
            else
            {
                assertions = policyAssertions;
            }

            // Same shared-policy accumulation as the connection policy: providers write in filter
            // order onto a single policy object.
            foreach (string pluginID in filteredProviders)
            {
                GetProviderInstance(pluginID).GetGeometryPolicy(policy,
                    GeometryRepositoryIdentifier, assertions, extendedParameters);
            }
            FillDefaultAssertionValues(policy, assertions);

            return policy;
        }

        /// <summary>
        ///    Returns true if the provider is registered (i.e. if AddProvider(<paramref name="pluginID"/>) has been called and false otherwise.
        /// </summary>
        /// <param name="pluginID">
        ///  The (ECPlugin) ID for the provider that is being searched for.
        /// </param>
        public virtual bool IsProviderRegistered(string pluginID)
        {
            if (pluginID == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("pluginID"));
            }

            return m_providerMap.ContainsKey(pluginID);
        }

        #region Policy

        /// <summary>
        ///    By default all assertions are valid and return bounded values.
        /// </summary>
        public abstract TServicePolicy DefaultPolicy
        {
            get;
        }

        /// <summary>
        ///    Checks that there are valid values for all policy assertions in the
        ///    default policy.
        /// </summary>
        private void ValidateDefaultPolicy()
        {
            // Military strength check
            ECPolicy policy = DefaultPolicy;
            if (policy == null)
            {
                throw ThrowingPolicy.Apply(new ProgrammerException("ECOM Service default policy can not be null."));
            }

            // Each declared assertion must have a default value; otherwise
            // FillDefaultAssertionValues could copy an unset value into a result.
            ICollection<string> assertions = ECPolicy.GetAllPolicyAssertionNames<TServicePolicy>();
            foreach (string assertion in assertions)
            {
                if (!policy.ContainsAssertionValue(assertion))
                {
                    throw ThrowingPolicy.Apply(new ProgrammerException
                        ("The default policy for the service <" + GetType() +
                        "> does not contain a value for assertion <" + assertion + ">"));
                }
            }
        }


        private void FillDefaultAssertionValues(ECPolicy policy, ICollection<string> assertions)
        {
            ECPolicy defaultPolicy = DefaultPolicy;

            if (defaultPolicy == null)
            {
                throw ThrowingPolicy.Apply(new ProgrammerException(

                        "ECOM Service default policy can not be null."));
            }

            foreach (string assertion in assertions)
            {
                // Values the providers have already set are never overwritten by defaults.
                if (!policy.ContainsAssertionValue(assertion))
                {
                    policy.SetAssertionValue(assertion, defaultPolicy.GetAssertionValue(assertion));
                }
            }
        }
        #endregion
    }
}
