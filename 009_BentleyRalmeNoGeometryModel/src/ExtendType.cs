namespace Bentley.RalmeNo.GeometryModel
{
    public enum ExtendType
    {
        /// <summary>
        /// PreserveGeometry is zero and so is the default.
        /// </summary>
        PreserveGeometry = 0,
        Reserved = 1,
    }
}
