using System;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Exception thrown is the user is configured incorrectly
    /// </summary>
    public class DgnECPluginConfigurationException : Bentley.RalmeNo.Objects.ECPersistenceProviderException
        {
        /// <summary>
        /// Creates an instance of this exception class.
        /// </summary>
        /// <param name="message">The message for the exception.</param>
        public DgnECPluginConfigurationException(string message) : base(message)
            {
            }
        }
    }
