namespace Bentley.RalmeNo.Objects
    {
    public interface IFormatFlagsProvider
        {
        /// <summary>
        /// Gets or sets the format flags.
        /// </summary>
        /// <value>
        /// The format flags.
        /// </value>
        int FormatFlags { get;set; }
        }
    }
