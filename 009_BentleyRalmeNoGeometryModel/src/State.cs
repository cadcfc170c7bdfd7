namespace Bentley.RalmeNo.GeometryModel
{
    public enum State
    {
        /// <summary>
        /// UnDefined is zero, so a default State is neither valid nor invalid.
        /// </summary>
        UnDefined = 0,
        Invalid = 1,
        Valid = 2
    }
}
