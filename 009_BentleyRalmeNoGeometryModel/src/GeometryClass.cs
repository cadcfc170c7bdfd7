namespace Bentley.RalmeNo.GeometryModel
{
    public enum GeometryClass
    {
        /// <summary>
        /// Normal is zero and so is the default class.
        /// </summary>
        Normal = 0,
        Construction = 1,
        InternalConstruction = 2,
        PickableConstruction = 3,
        /// <summary>
        /// The layout class: the entities of the design itself, not of construction (the normal class).
        /// </summary>
        Layout = Normal,
    }
}
