namespace Bentley.RalmeNo.GeometryModel
{
    public enum DistanceDefinitionMethod
    {
        /// <summary>
        /// EntireElement is zero, so a default value selects the whole element.
        /// </summary>
        EntireElement = 0,
        GivenDistance = 1,
        GivenLength = 2,
        Calculated = 3,
        // The bounds of the plan geometry (the projecting slope rule reads it).
        UsingPlanGeometry = 4,
    }
}
