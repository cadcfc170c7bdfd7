namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Enumeration of methods that can be executed through the civil DOT expression.  The DOT syntax follows the
    /// following format:  propertyName.method.  So if you want to display the start station for an alignment, the
    /// expression would be &lt;alignment_name&gt;.SL0 - the SL0 is the method type <see cref="StationStart"/>.
    /// </summary>
    public enum CivilExpressionMethodType
        {
        /// <summary>Start station of some civil parameter.</summary>
        StationStart,

        /// <summary>End station of some civil parameter.</summary>
        StationEnd,

        /// <summary>Start offset of some civil parameter.</summary>
        OffsetStart,

        /// <summary>End offset of some civil parameter.</summary>
        OffsetEnd,

        /// <summary>Start elevation of some civil parameter.</summary>
        ElevationStart,

        /// <summary>End elevation of some civil parameter.</summary>
        ElevationEnd,

        /// <summary>Name of station equation associated with the start point (if any) of some civil parameter.</summary>
        StationEquationNameStart,

        /// <summary>Name of station equation associated with the end point (if any) of some civil paramter.</summary>
        StationEquationNameEnd,

        /// <summary>Name of parent (if any) horizontal alignment of some civil parameter.</summary>
        Corridor_HorizontalAlignmentName,

        /// <summary>Name of parent (if any) vertical alignment of some civil parameter.</summary>
        Corridor_VerticalAlignmentName,

        /// <summary>Name of parent (if any) corridor of some civil parameter.</summary>
        Corridor_Name,

        /// <summary>Name of transition template at the start of the transition.</summary>
        Corridor_TemplateName,

        /// <summary>Drop amount at the start of the transition.</summary>
        Corridor_TemplateDropStartStation,

        /// <summary>Drop amount at the end of the transition.</summary>
        Corridor_TemplateDropEndStation,
        
        /// <summary>The template of the surface that this point was placed on.</summary>
        SurfaceTemplate_TemplateName,

        /// <summary>The corridor surface that this terrain model point is derived from.</summary>
        SurfaceTemplate_TerrainName,

        /// <summary>Information about the curve for the point of intersection.</summary>
        Alignment_CurveInformation,

        /// <summary>Station value for the starting end of a civil object.</summary>
        StationAtStartPoint,

        /// <summary>Station value for the ending end of a civil object.</summary>
        StationAtEndPoint,

        /// <summary>Station value for the POI of a civil object.</summary>
        StationAtIntersectionPoint,

        /// <summary>Length of some mesh.</summary>
        MeshLength,

        /// <summary>The element at the index along an alignment (the presentation library's curve information).</summary>
        Alignment_StationAtIndex
        }
    }
