namespace Bentley.RalmeNo.Objects
    {
    public interface IRatioProvider
        {
        /// <summary>
        /// Gets or sets the ratio.
        /// </summary>
        /// <value>
        /// The ratio.
        /// </value>
        Ratio Ratio { get;set;}
        }
    }
