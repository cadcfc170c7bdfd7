/*
 * Holds the EC class and relationship-class names of the content management schema as compile-time
 * string constants, plus one resource root name. The binders compare
 * DirectedRelationship.RelationshipClass.Name against these values to pick the holder or list that
 * a relationship maps to. Each value must therefore match the schema name exactly, character for
 * character. Because they are const, C# copies the values into every assembly that references them
 * when it compiles.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Graphics.EC;


namespace Bentley.RalmeNo.ContentManagementModel.EC
	{
	/// <summary>
	/// Holds only constants and has no instance state.
	/// </summary>
	public class Constants
		{
		/// <summary>
		/// The REL_ContentManagementModel__* values below begin with this same spelling.
		/// </summary>
		public const string					CLASS_ContentManagementModel	= "ContentManagementModel";

		/// <summary>
		/// Values follow a Source__Target pattern. The binders also test RelatedDirection, so a
		/// name matches at only one end of the relationship.
		/// </summary>
		public const string					REL_FeaturizedEntity__GeometryAspectRule	= "FeaturizedEntity__GeometryAspectRule";
		/// <summary>
		/// ECObjectSettingsRuleBinder resolves this name, taken Forward, to the rule's
		/// FeaturizedEntityHolder.
		/// </summary>
		public const string					REL_FeaturizedEntity__ObjectSettingsRule	= "FeaturizedEntity__ObjectSettingsRule";
		/// <summary>
		/// ECObjectSettingsRuleBinder resolves this name, taken Backward, to the rule's
		/// ObjectSettingsHolder.
		/// </summary>
		public const string					REL_ObjectSettingsRule__ObjectSettings		= "ObjectSettingsRule__ObjectSettings";

		/// <summary>
		/// ECObjectSettingsBinder maps this name, taken Backward, to
		/// ObjectSettings.ApplicationObjectSettingsList, which is a list rather than a single
		/// holder.
		/// </summary>
		public const string					REL_ObjectSettings__ApplicationObjectSettings			= "ObjectSettings__ApplicationObjectSettings";
		public const string					REL_ApplicationObjectSettings__GeometryAspect			= "ApplicationObjectSettings__GeometryAspect";
		/// <summary>
		/// A distinct name from the one above. Matching is by exact string, so the two are never
		/// interchangeable.
		/// </summary>
		public const string					REL_ApplicationObjectSettings__GeometryAspect_V2		= "ApplicationObjectSettings__GeometryAspect_V2";

		/// <summary>
		/// Names that pair the model with category-scoped name sets, one per kind of content.
		/// </summary>
		public const string					REL_ContentManagementModel__CategoryNameSet						= "ContentManagementModel__CategoryNameSet";
		public const string					REL_ContentManagementModel__CategoryObjectSettingsNameSet		    = "ContentManagementModel__CategoryObjectSettingsNameSet";
		public const string					REL_ContentManagementModel__CategoryAnnotationDefinitionNameSet	= "ContentManagementModel__CategoryAnnotationDefinitionNameSet";
		public const string					REL_ContentManagementModel__CategoryAnnotationGroupNameSet		    = "ContentManagementModel__CategoryAnnotationGroupNameSet";
		public const string					REL_ContentManagementModel__CategoryRoleNameSet				    = "ContentManagementModel__CategoryRoleNameSet";
        public const string                 REL_ContentManagementModel__CategoryLabelDefinitionNameSet          = "ContentManagementModel__CategoryLabelDefinitionNameSet";



		/// <summary>
		/// Names that pair the model with name sets that are not scoped to a category.
		/// </summary>
		public const string					REL_ContentManagementModel__ObjectSettingsNameSet			    = "ContentManagementModel__ObjectSettingsNameSet";
		public const string					REL_ContentManagementModel__RoleNameSet							   = "ContentManagementModel__RoleNameSet";

		public const string					REL_ContentManagementModel__GeometryAspectNameSet				= "ContentManagementModel__GeometryAspectNameSet";
		public const string					REL_ContentManagementModel__AnnotationGroupNameSet				= "ContentManagementModel__AnnotationGroupNameSet";
		public const string					REL_ContentManagementModel__AnnotationDefinitionNameSet			= "ContentManagementModel__AnnotationDefinitionNameSet";
        public const string                 REL_ContentManagementModel__LabelDefinitionNameSet              = "ContentManagementModel__LabelDefinitionNameSet";

		public const string					REL_Category__CategoryNameSet					= "Category__CategoryNameSet";
		/// <summary>
		/// These values put three underscores between the parts, unlike the constant names.
		/// Comparisons use the value, so refer to the constant rather than rebuilding the string.
		/// ECObjectSettingsBinder and ECGeometryAspectBinder match REL_Category__ObjectSettings and
		/// REL_Category__GeometryAspect, taken Forward, to each object's ParentCategoryHolder.
		/// </summary>
		public const string					REL_Category__GeometryAspect					= "Category___GeometryAspect";
		public const string					REL_Category__ObjectSettings					= "Category___ObjectSettings";
		public const string					REL_Category__AnnotationDefinition				= "Category___AnnotationDefinition";
		public const string					REL_Category__AnnotationGroup					= "Category___AnnotationGroup";
		public const string					REL_Category__Role								= "Category___Role";
		public const string					REL_Category__ParameterDefinition				= "Category___ParameterDefinition";
        public const string                 REL_Category__LabelDefinition                   = "Category___LabelDefinition";

		public const string					REL_ContentManagementModel__GeometryAspect						= "ContentManagementModel__GeometryAspect";
		public const string					REL_AnnotationProcessingGroup__FeaturizedEntity					= "AnnotationProcessingGroup__FeaturizedEntity";
		public const string					REL_AnnotationProcessingGroup__Annotation						= "AnnotationProcessingGroup__Annotation";
		public const string					REL_AnnotationProcessingGroup__Role								= "AnnotationProcessingGroup__Role";
		public const string					REL_AnnotationProcessingGroup__AnnotationGroup					= "AnnotationProcessingGroup__AnnotationGroup";
		public const string					REL_Annotation__AnnotationDefinition							= "Annotation__AnnotationDefinition";
		/// <summary>
		/// ECGeometryAspectBinder maps this name, taken Backward, to
		/// GeometryAspect.AnnotationGroupReferenceList.
		/// </summary>
		public const string					REL_GeometryAspect__AnnotationGroupReference                    = "GeometryAspect__AnnotationGroupReference";
		public const string					REL_AnnotationGroupReference__AnnotationGroup					= "AnnotationGroupReference__AnnotationGroup";
		public const string					REL_AnnotationGroup__RoleSet									= "AnnotationGroup__RoleSet";
		public const string					REL_RoleSet__AnnotationDefinition								= "RoleSet__AnnotationDefinition";
		public const string					REL_AnnotationGroupReference__RoleSetOverrides					= "AnnotationGroupReference__RoleSetOverrides";
		public const string					REL_RoleSetOverrides__RoleSet									= "RoleSetOverrides__RoleSet";
		public const string					REL_RoleSetBase__Role											= "RoleSetBase__Role";

		/// <summary>
		/// ECGeometryAspectBinder maps this name, taken Backward, to
		/// GeometryAspect.GeometryAspectRulesList.
		/// </summary>
		public const string					REL_GeometryAspectRule__GeometryAspect							= "GeometryAspectRule__GeometryAspect";
        
        /// <summary>
        /// Relationship names that link a label definition to an element template, a dimension
        /// style and a text style.
        /// </summary>
        public const string                 REL_LabelDefinition__ElementTemplate                                         = "LabelDefinition__ElementTemplate";
        public const string                 REL_LabelDefinition__DimensionStyle                                         =   "LabelDefinition__DimensionStyle";
        public const string                 REL_LabelDefinition__DgnTextStyle                                            = "LabelDefinition__DgnTextStyle";

		/// <summary>
		/// Dotted root name for the localizable string resources.
		/// </summary>
		public const string					LOCALIZABLE_STRINGS_RESOURCES_ROOT				= "Bentley.RalmeNo.ContentManagementModel.ECBinders.LocalizableStrings";
		}
	}
