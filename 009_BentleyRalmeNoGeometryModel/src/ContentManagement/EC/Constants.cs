/// <summary>
/// Contains constants pertinent to the Geometry Model object model.
/// </summary>
namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    /// <summary>
    /// Holds relationship-class names as string constants. Each value is its field name without the
    /// REL_ prefix, written as the source class, two underscores, then the related end:
    /// REL_SolidGeometryAspect__TopElementTemplateHolder holds
    /// "SolidGeometryAspect__TopElementTemplateHolder". The binders in this namespace compare
    /// RelationshipClass.Name against string literals of the same text, not against these fields,
    /// so editing a value here does not change what they match and the two have to be kept equal by
    /// hand. Because the fields are const, their values are copied into any assembly that reads
    /// them at its own compile time, so such callers need a rebuild after a change.
    /// </summary>
    public class Constants 
    {
        /// <summary>
        /// Six relationships from GeometricGeometryAspect. ECGeometricGeometryAspectBinder maps
        /// each of these names, traversed Forward, to the holder property with the same stem; for
        /// example, PlanElementTemplate goes to PlanElementTemplateHolder.
        /// </summary>
        public const string REL_GeometricGeometryAspect__DefaultElementTemplate = "GeometricGeometryAspect__DefaultElementTemplate";
        public const string REL_GeometricGeometryAspect__PlanElementTemplate = "GeometricGeometryAspect__PlanElementTemplate";
        public const string REL_GeometricGeometryAspect__ProfileElementTemplate = "GeometricGeometryAspect__ProfileElementTemplate";
        public const string REL_GeometricGeometryAspect__CrossSectionElementTemplate = "GeometricGeometryAspect__CrossSectionElementTemplate";
        public const string REL_GeometricGeometryAspect__ThreeDElementTemplate = "GeometricGeometryAspect__ThreeDElementTemplate";
        public const string REL_GeometricGeometryAspect__SchematicElementTemplate = "GeometricGeometryAspect__SchematicElementTemplate";
        public const string REL_LinearGeometryAspect__PlanArcElementTemplate = "LinearGeometryAspect__PlanArcElementTemplate";
        public const string REL_LinearGeometryAspect__PlanSpiralElementTemplate = "LinearGeometryAspect__PlanSpiralElementTemplate";
        /// <summary>
        /// Names starting with LinearGeometryAspect and with ProfileGeometryAspect both end in
        /// ProfileIntersectionElementTemplate, and only the source-class prefix keeps the two
        /// values distinct.
        /// </summary>
        public const string REL_LinearGeometryAspect__ProfileIntersectionElementTemplate = "LinearGeometryAspect__ProfileIntersectionElementTemplate";
        public const string REL_ProfileGeometryAspect__ProfileCurveElementTemplate = "ProfileGeometryAspect__ProfileCurveElementTemplate";
        public const string REL_ProfileGeometryAspect__ProfileProjectionElementTemplate = "ProfileGeometryAspect__ProfileProjectionElementTemplate";
        public const string REL_ProfileGeometryAspect__ProfileIntersectionElementTemplate = "ProfileGeometryAspect__ProfileIntersectionElementTemplate";
        /// <summary>
        /// The solid group ends in ElementTemplateHolder rather than ElementTemplate. Its four side
        /// ends differ only by the trailing digit 1 to 4.
        /// </summary>
        public const string REL_SolidGeometryAspect__TopElementTemplateHolder = "SolidGeometryAspect__TopElementTemplateHolder";
        public const string REL_SolidGeometryAspect__BottomElementTemplateHolder = "SolidGeometryAspect__BottomElementTemplateHolder";
        public const string REL_SolidGeometryAspect__SideElementTemplateHolder1 = "SolidGeometryAspect__SideElementTemplateHolder1";
        public const string REL_SolidGeometryAspect__SideElementTemplateHolder2 = "SolidGeometryAspect__SideElementTemplateHolder2";
        public const string REL_SolidGeometryAspect__SideElementTemplateHolder3 = "SolidGeometryAspect__SideElementTemplateHolder3";
        public const string REL_SolidGeometryAspect__SideElementTemplateHolder4 = "SolidGeometryAspect__SideElementTemplateHolder4";
        /// <summary>
        /// ECSurfaceTemplateObjectSettingsBinder matches these four names. The names use the plural
        /// "Contours", but the holder properties they are mapped to use the singular
        /// MajorContourObjectSettingsHolder and MinorContourObjectSettingsHolder.
        /// </summary>
        public const string REL_SurfaceTemplateObjectSettings__TopMeshObjectSettings = "SurfaceTemplateObjectSettings__TopMeshObjectSettings";
        public const string REL_SurfaceTemplateObjectSettings__BottomMeshObjectSettings = "SurfaceTemplateObjectSettings__BottomMeshObjectSettings";
        public const string REL_SurfaceTemplateObjectSettings__MajorContoursObjectSettings = "SurfaceTemplateObjectSettings__MajorContoursObjectSettings";
        public const string REL_SurfaceTemplateObjectSettings__MinorContoursObjectSettings = "SurfaceTemplateObjectSettings__MinorContoursObjectSettings";
        /// <summary>
        /// The linear-template group repeats the same four mesh and contour ends and adds three
        /// element-template ends.
        /// </summary>
        public const string REL_LinearTemplateObjectSettings__TopMeshObjectSettings = "LinearTemplateObjectSettings__TopMeshObjectSettings";
        public const string REL_LinearTemplateObjectSettings__BottomMeshObjectSettings = "LinearTemplateObjectSettings__BottomMeshObjectSettings";
        public const string REL_LinearTemplateObjectSettings__MajorContoursObjectSettings = "LinearTemplateObjectSettings__MajorContoursObjectSettings";
        public const string REL_LinearTemplateObjectSettings__MinorContoursObjectSettings = "LinearTemplateObjectSettings__MinorContoursObjectSettings";
        public const string REL_LinearTemplateObjectSettings__CorridorElementTemplate = "LinearTemplateObjectSettings__CorridorElementTemplate";
        public const string REL_LinearTemplateObjectSettings__TemplateDropElementTemplate = "LinearTemplateObjectSettings__TemplateDropElementTemplate";
        public const string REL_LinearTemplateObjectSettings__PointControlElementTemplate = "LinearTemplateObjectSettings__PointControlElementTemplate";
        /// <summary>
        /// The corridor group repeats the four mesh and contour ends and then lists eight
        /// element-template ends. Two of these, TemplateDrop and PointControl, also appear under
        /// LinearTemplateObjectSettings with a different prefix.
        /// </summary>
        public const string REL_CorridorObjectSettings__TopMeshObjectSettings = "CorridorObjectSettings__TopMeshObjectSettings";
        public const string REL_CorridorObjectSettings__BottomMeshObjectSettings = "CorridorObjectSettings__BottomMeshObjectSettings";
        public const string REL_CorridorObjectSettings__MajorContoursObjectSettings = "CorridorObjectSettings__MajorContoursObjectSettings";
        public const string REL_CorridorObjectSettings__MinorContoursObjectSettings = "CorridorObjectSettings__MinorContoursObjectSettings";
        public const string REL_CorridorObjectSettings__CorridorElementTemplate = "CorridorObjectSettings__CorridorElementTemplate";
        public const string REL_CorridorObjectSettings__SingleStationDropElementTemplate = "CorridorObjectSettings__SingleStationDropElementTemplate";
        public const string REL_CorridorObjectSettings__TemplateDropElementTemplate = "CorridorObjectSettings__TemplateDropElementTemplate";
        public const string REL_CorridorObjectSettings__TransitionElementTemplate = "CorridorObjectSettings__TransitionElementTemplate";
        public const string REL_CorridorObjectSettings__PointControlElementTemplate = "CorridorObjectSettings__PointControlElementTemplate";
        public const string REL_CorridorObjectSettings__KeyStationElementTemplate = "CorridorObjectSettings__KeyStationElementTemplate";
        public const string REL_CorridorObjectSettings__EndConditionExceptionElementTemplate = "CorridorObjectSettings__EndConditionExceptionElementTemplate";
        public const string REL_CorridorObjectSettings__SecondaryAlignmentElementTemplate = "CorridorObjectSettings__SecondaryAlignmentElementTemplate";
        public const string REL_SuperElevationObjectSettings__LeftSideElementTemplate = "SuperElevationObjectSettings__LeftSideElementTemplate";
        public const string REL_SuperElevationObjectSettings__RightSideElementTemplate = "SuperElevationObjectSettings__RightSideElementTemplate";
        /// <summary>
        /// In this pair the related end is a geometry aspect, not an element template or a settings
        /// object as in every other group.
        /// </summary>
        public const string REL_MeshObjectSettings__ReplacedGeometryAspect = "MeshObjectSettings__ReplacedGeometryAspect";
        public const string REL_MeshObjectSettings__NotReplacedGeometryAspect = "MeshObjectSettings__NotReplacedGeometryAspect";
    }
}
