using System;
using System.Collections.Generic;

using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// The Format Settings Manager provides methods to associate providers with individual
    /// format types.
    /// </summary>
    /// <see cref="IFormatSettingsProvider"/>
    public sealed class FormatSettingsManager
    {
        public const string ModelSettingsFormatGuid = "{275D3A45-20D5-435a-924E-D2F0695D8A14}";

        private static FormatSettingsManager s_instance;
        private Dictionary<Guid, IFormatSettingsProvider> m_providers = new Dictionary<Guid, IFormatSettingsProvider>();

        private FormatSettingsManager() { }

        /// <summary>
        /// Gets the singleton instance of the FormatSettingsManager class.
        /// </summary>
        /// <remarks>
        /// The singleton instance is created on the first access.
        /// </remarks>
        public static FormatSettingsManager Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new FormatSettingsManager();
                }
                return s_instance;
            }
        }

        /// <summary>
        /// Provides a mechanism for an application to register itself as a specific settings provider. Providers that have
        /// already registered themself then those settings will be replaced.
        /// </summary>
        /// <param name="provider">The provider to register.</param>
        public void RegisterProvider(IFormatSettingsProvider provider)
        {
            // If the provider is already added then remove it to replace.
            if (m_providers.ContainsKey(provider.Id))
            {
                // Removing before Add keeps Add from throwing on a duplicate key, so the latest
                // registration for an Id wins.
                m_providers.Remove(provider.Id);
            }
            m_providers.Add(provider.Id, provider);
        }

        /// <summary>
        /// Returns the provider associated with the specified id.
        /// </summary>
        public IFormatSettingsProvider this[Guid id]
        {
            get
            {
                // An unknown id never yields null. Each miss returns a new NullProvider whose
                // GetSettings calls return null.
                if (m_providers.ContainsKey(id))
                    return m_providers[id];
                else
                    return new NullProvider();
            }
        }

        /// <summary>
        /// Returns the provider associated with the specified id.
        /// </summary>
        public IFormatSettingsProvider this[string id]
        {
            // The string is parsed with new Guid, so a malformed id throws FormatException and a
            // null one throws ArgumentNullException. The braced form of ModelSettingsFormatGuid is
            // accepted.
            get { return this[new Guid(id)]; }
        }

        /// <summary>
        /// Notifies remaining settings providers that a new file has been opened.
        /// </summary>
        /// <remarks>
        /// Normally this method is handles internally by the Framework.
        /// </remarks>
        public void NewDesignFile()
        {
            // A provider must not register during this call, since changing the dictionary while
            // enumerating Values throws InvalidOperationException.
            foreach (IFormatSettingsProvider provider in m_providers.Values)
            {
                // Only providers that also implement IFormatSettingsProviderExt are notified.
                // Others are skipped.
                IFormatSettingsProviderExt provider_ext = provider as IFormatSettingsProviderExt;
                if (provider_ext != null)
                {
                    provider_ext.NewDesignFile();
                }
            }
        }

        /// <summary>
        /// This provider is only returned by the indexer and never stored in m_providers.
        /// </summary>
        private class NullProvider : IFormatSettingsProvider
        {
            #region IFormatSettingsProvider Members

            public Guid Id
            {
                get { return Guid.Empty; }
            }

            public IECInstance GetSettings()
            {
                return null;
            }

            public IECInstance GetSettings(Object model)
            {
                return null;
            }

            #endregion
        }
    }
}
