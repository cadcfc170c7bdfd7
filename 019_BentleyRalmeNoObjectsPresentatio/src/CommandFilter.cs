namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// The CommandFilter class answers whether a specific CommandKey is available.
    /// </summary>
    internal sealed class CommandFilter
    {
        #region Static Methods

        /// <summary>
        /// Allow service to answer if a command is available.
        /// </summary>
        /// <param name="keyIn">The key-in of the command.</param>
        /// <returns>
        /// Return true if the command is available, otherwise false.
        /// </returns>
        public static bool CommandAvailable(string keyIn)
        {
            // The service is looked up on first use and cached; if the lookup fails, it is tried
            // again on the next call.
            if (s_commandFilter == null)
            {
                ServiceManager.Instance.TryGetService<ICommandFilter>(out s_commandFilter);
                 
            }

            // With no filter service registered, every command is treated as unavailable.
            if (s_commandFilter == null)
                return false;

            return s_commandFilter.CommandAvailable(keyIn);
        }

        #endregion
        #region Private

        private CommandFilter()
        {
        }

        #endregion

        #region Fields

        private static ICommandFilter s_commandFilter;

        #endregion
    }
}
