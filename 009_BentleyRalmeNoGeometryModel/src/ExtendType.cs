namespace Bentley.RalmeNo.GeometryModel
{
    public enum ExtendType
    {
        /// <summary>
        /// PreserveGeometry is zero and so is the default.
        /// </summary>
        PreserveGeometry = 0,
        Reserved = 1,
        // The markers' and interval rules' other kinds: no extension, extension along an arc.
        None = 2,
        Arc = 3,
    }
}
