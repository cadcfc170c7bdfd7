using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Collections;
using Bentley.ECSystem;
using System.ServiceModel;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.ServiceModel;


namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Geometry handler service in-process.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Reentrant)]
    [Bentley.ECSystem.ServiceModel.ErrorHandlerBehavior]
    [ECExtension]
    internal class GeometryHandlerServiceInProcess : GeometryHandlerService
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GeometryHandlerServiceInProcess"/> class
        /// </summary>
        public GeometryHandlerServiceInProcess()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeometryHandlerServiceInProcess"/> class
        /// </summary>
        /// <param name="providers">The list of available providers.</param>
        public GeometryHandlerServiceInProcess(IList<GeometryHandlerProvider> providers) : base(providers)
        {
        }

        /// <summary>
        /// Gets the default policy.
        /// </summary>
        public override GeometryRepositoryConnectionServicePolicy DefaultPolicy
        {
            get { return GeometryRepositoryConnectionServicePolicy.DefaultPolicy; }
        }

        /// <summary>
        /// Provides the geometry handler that gives access to the geometry models
        /// </summary>
        /// <param name="connection">The input connection</param>
        /// <param name="extendedParameters">The optional extended parameters</param>
        /// <returns>The geometry handler or Null when it is not supported</returns>
        public override GeometryHandler GetGeometryHandler(GeometryRepositoryConnection connection, IExtendedParameters extendedParameters)
        {
            // This check sits outside the try block, so a null connection reaches the caller as an
            // exception instead of a null result.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            var providerNames = FilterProviderCollection(extendedParameters);
            try
            {
                // Providers are tried in the order FilterProviderCollection returns. The first
                // non-null handler wins and later providers are not asked.
                foreach (string providerName in providerNames)
                {
                    GeometryHandlerProvider provider = GetProviderInstance(providerName);

                    if (provider == null)
                    {
                        // This exception is caught below, so a missing provider makes the whole
                        // call return null without trying the providers after it.
                        throw new ProviderNotFoundException(providerName, "while executing operations");
                    }

                    GeometryHandler handler = provider.GetGeometryHandler(connection, extendedParameters);

                    if (handler != null)
                    {
                        return handler;
                    }

                }
            }
            catch (Exception)
            {
                // return null if any exceptions were encountered
            }

            // Null is returned when no provider gave a handler, when the provider list is empty,
            // or after any exception.
            return null;
        }
    }
}
