namespace Bentley.InRoads.Sdk.CrossSection
{
    /// <summary>
    /// Defines the kinds of cross sections
    /// </summary>
    public enum CrossSectionType
    {
        /// <summary>
        /// Cross section
        /// </summary>
        CrossSection,

        /// <summary>
        /// Skew section
        /// </summary>
        SkewSection,

        /// <summary>
        /// Typical section
        /// </summary>
        TypicalSection,
    }
}
