namespace Bentley.RalmeNo.GeometryModel
{
    public enum State
    {
        /// <summary>
        /// UnDefined is zero, so a default State is neither valid nor invalid.
        /// </summary>
        UnDefined = 0,
        Invalid = 1,
        Valid = 2,
        // The states the complex rules also give an entity: made and not yet evaluated, and no longer there.
        New = 3,
        NonExistent = 4,
        // The states the geometry model's filters read: deleted, and (a terrain) without data.
        Deleted = 5,
        Empty = 6
    }
}
