namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Enables to pass appropriate OptionEntry to createExtendedDataAndValue
    /// </summary>
    public interface IOptionEntryHandleProvider
        {
        /// <summary>
        /// Gets the option entry base.
        /// </summary>
        /// <value>
        /// The option entry base.
        /// </value>
        OptionEntryHandle OptionEntryHandle
            {
            // Read-only here; OptionEntry also offers a setter that rebinds its change
            // notifications to the new handle.
            get;
            }
        }
    }
