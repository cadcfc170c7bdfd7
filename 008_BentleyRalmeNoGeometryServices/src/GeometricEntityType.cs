namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Enumeration for supported geometry entity types
    /// </summary>
    public enum GeometricEntityType
    {
        // Top level geometry
        Unsupported = 0,
        /// <summary>
        /// Values are explicit; changing them would change how stored or serialised values are read
        /// back.
        /// </summary>
        Line = 1,
        Curves = 2,
        Spirals = 3,

        // entities contained within top level geometry
        PointList = 100,
        /// <summary>
        /// Nested kinds begin at 100 and the alignment-related kinds at 200, leaving gaps so that
        /// new kinds can be added inside each band.
        /// </summary>
        SurveyChains = 200,

        // alignment elements
        Alignment = 201,
        Parcels = 202,
        Profile = 203,
        PlanLinear = 204,
        SuperElevation = 205,
        Cant = 206,
        SpeedTable = 207,
        Text = 208,
    };
}
