using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Formatting
    {
/// <summary>
/// Manager the provides central access to formatting providers known to the architecture.
/// </summary>

    public sealed class FormattingProvidersManager
        {
        #region Fields and Constructors

        static FormattingProvidersManager s_instance;
        Dictionary<Guid, IFormattingProvider> m_providers = new Dictionary<Guid, IFormattingProvider>();

        FormattingProvidersManager()
            {
            }

        #endregion

        #region Public Members

/// <summary>
/// Singleton instance of the FormattingProvidersManager class.
/// </summary>
        public static FormattingProvidersManager Instance
            {
            get
                {
                // Created on first access; the private constructor makes this the only way to get
                // an instance.
                if (s_instance == null)
                    {
                    s_instance = new FormattingProvidersManager();
                    }
                return s_instance;
                }
            }
/// <summary>
/// Call this to registerthe existance of a FormattingProvider with the FormattingProvidersManager.
/// </summary>

        public void RegisterProvider(IFormattingProvider provider)
            {
            // Ids must be unique: Dictionary.Add throws ArgumentException if a provider with the
            // same Id is already registered.
            m_providers.Add(provider.Id, provider);
            }
/// <summary>
/// Returns a FormattingProvider by its Id.
/// </summary>
        public IFormattingProvider this[Guid id]
            {
            get
                {
                if (m_providers.ContainsKey(id))
                    {
                    return m_providers[id];
                    }
                // Unknown ids never yield null; a new fallback provider is returned each time, so
                // callers can format without a null check.
                return new NullProvider();
                }
            }
/// <summary>
/// Returns a formatting provider by its Id.
/// </summary>

        public IFormattingProvider this[string id]    // a convenience function to accept guid strings
            {
            get
                {
                // The string must parse as a Guid; the Guid constructor throws on null or
                // malformed text.
                return this[new Guid(id)];
                }
            }
        #endregion

        /// <summary>
        /// Fallback for unregistered ids: every FormatValue overload ignores flags, model,
        /// precision and format and returns value.ToString(); Parse always returns null.
        /// </summary>
        private class NullProvider : IFormattingProvider
            {
            public Guid Id
                {
                get
                    {
                    return Guid.Empty;
                    }
                }

            public string FormatValue(Object value, Object flags)
                {
                return value.ToString();
                }
            public string FormatValue(Object value, Object flags, Object model)
                {
                return value.ToString();
                }
            public string FormatValue(Object value, Object flags, Object model, int precision)
                {
                return value.ToString();
                }
            public string FormatValue(Object value, Object flags, Object model, int precision, int format)
                {
                return value.ToString();
                }
            public string FormatValue(Object value, Object flags, Object model, int precision, int format, Object otherFormat)
                {
                return value.ToString();
                }

            public object Parse(string textValue, object flags)
                {
                return null;
                }
            }

        }
    }
