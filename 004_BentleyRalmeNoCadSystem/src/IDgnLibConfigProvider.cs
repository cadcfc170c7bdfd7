using System.Collections.Generic;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Interface to extend the requested configuration variables of a object space
    /// </summary>
    public interface IDgnLibConfigProvider
        {
        /// <summary>
        /// query final value of dgn config variables to be requested for this type of external model provider (workspace or application models)
        /// </summary>
        /// <value>list of names of workspace or application configuration variables that are requested</value>
        IEnumerable <string> GetConfigVariable();
        }
    }
