namespace Bentley.InRoads.Sdk.Profile
{
    /// <summary>
    /// Defines the values used to set the direction in which profiles are plotted 
    /// </summary>
    public enum ProfilePlotDirection
    {
        /// <summary>
        /// Plot direction right to left
        /// </summary>
        RightToLeft = -1,

        /// <summary>
        /// Plot direction left to right
        /// </summary>
        LeftToRight = 1,
    }
}
