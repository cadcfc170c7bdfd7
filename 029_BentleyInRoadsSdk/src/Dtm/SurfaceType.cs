namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    ///     Defines an enumerator of Irx.Dtm.SurfaceType      
    /// </summary>
    public enum SurfaceType
    {
        /// <summary>
        ///       The surface type is unknown
        /// </summary>
        Unknown = -1,

        /// <summary>
        ///     An existing surface
        /// </summary>
        Existing = 0,

        /// <summary>
        ///     A Substrata surface
        /// </summary>
        Substrata = 2,

        /// <summary>
        ///     A ignore Surface
        /// </summary>
        Ignore = 3,

        /// <summary>
        ///     A Subgrade Surface
        /// </summary>
        Subgrade = 4,

        /// <summary>
        ///     A design surface
        /// </summary>
        Design = 1,
    }
}
