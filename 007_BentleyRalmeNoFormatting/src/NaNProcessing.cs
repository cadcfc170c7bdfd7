namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// If a standard value in the value list handles Dynamic entry processing.  Allows or disallows NaN values.  NaN is interpreted as 'no input'.
    /// </summary>
    public enum NaNProcessing
        {
        /// <summary>NaN values are not allowed for this standard value.</summary>
        None,

        /// <summary>A NaN value is allowed for this standard value.</summary>
        Allowed
        }
}
