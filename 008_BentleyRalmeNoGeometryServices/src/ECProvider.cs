using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECSystem;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Base class for all geometry service providers
    /// </summary>
    /// <typeparam name="TServicePolicy">The policy type of the service</typeparam>
    public abstract class ECProvider<TServicePolicy> where TServicePolicy : ECPolicy, new()
    {
        /// <summary>
        /// Gets the ec plugin identifier
        /// </summary>
        /// <returns>The plugin identifier</returns>
        public abstract ECPluginIdentifier GetECPluginIdentifier();

        /// <summary>
        /// Fills in the policy of the provider
        /// </summary>
        /// <param name="policy">The policy</param>
        /// <param name="policyAssertions">The policy assertions</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        public virtual void GetProviderPolicy(TServicePolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Fills in the policy for a geometry repository connection
        /// </summary>
        /// <param name="policy">The policy</param>
        /// <param name="GeometryRepositoryConnection">The connection</param>
        /// <param name="policyAssertions">The policy assertions</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        public virtual void GetGeometryRepositoryConnectionPolicy(TServicePolicy policy, GeometryRepositoryConnection GeometryRepositoryConnection, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Fills in the policy for a geometry repository
        /// </summary>
        /// <param name="policy">The policy</param>
        /// <param name="GeometryRepositoryIdentifier">The geometry repository identifier</param>
        /// <param name="policyAssertions">The policy assertions</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        public virtual void GetGeometryPolicy(TServicePolicy policy, GeometryRepositoryIdentifier GeometryRepositoryIdentifier, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
        }

        /// <summary>
        /// Gets a file filter for the locations supported by this provider
        /// </summary>
        /// <returns>A filter string</returns>
        public virtual string GetFileFilter()
        {
            // The base offers no filter, and providers that browse files override this.
            // GeometryRepositoryConnectionProvider builds its filter from its extension table. The
            // policy methods above are no-ops by default, so a provider that does not override
            // them leaves the passed policy and assertion collection unchanged.
            return string.Empty;
        }
    }
}
