/*
 * Holds the relationship class names of the content-management EC schema as string constants. Each
 * nested static class carries one const Name, so a name can serve wherever C# needs a compile-time
 * constant, such as a switch case label or an attribute argument.
 */
namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    /// <summary>
    /// The names of the content-management schema's relationship classes the binders switch on (the same strings as
    /// Constants.REL_*), one nested class a relationship so that each Name is a constant.
    /// </summary>
    public static class ECRelationships
    {
        /// <summary>
        /// Each Name repeats its nested class's name without the __NamedRelationshipClass ending.
        /// The string is a literal, so renaming a nested class leaves its Name unchanged, and the
        /// two must be kept in step by hand.
        /// </summary>
        public static class AnnotationGroupReference__AnnotationGroup__NamedRelationshipClass { public const string Name = "AnnotationGroupReference__AnnotationGroup"; }
        public static class AnnotationGroupReference__RoleSetOverrides__NamedRelationshipClass { public const string Name = "AnnotationGroupReference__RoleSetOverrides"; }
        public static class AnnotationGroup__RoleSet__NamedRelationshipClass { public const string Name = "AnnotationGroup__RoleSet"; }
        /// <summary>
        /// ApplicationObjectSettings has two relationships to GeometryAspect, this one and the one
        /// without _V2. They are distinct strings, so code switching on them needs a case for each.
        /// </summary>
        public static class ApplicationObjectSettings__GeometryAspect_V2__NamedRelationshipClass { public const string Name = "ApplicationObjectSettings__GeometryAspect_V2"; }
        public static class ApplicationObjectSettings__GeometryAspect__NamedRelationshipClass { public const string Name = "ApplicationObjectSettings__GeometryAspect"; }
        public static class Category___Role__NamedRelationshipClass { public const string Name = "Category___Role"; }
        public static class GeometryAspect__AnnotationGroupReference__NamedRelationshipClass { public const string Name = "GeometryAspect__AnnotationGroupReference"; }
        public static class ObjectSettings__ApplicationObjectSettings__NamedRelationshipClass { public const string Name = "ObjectSettings__ApplicationObjectSettings"; }
        public static class RoleSetOverrides__RoleSet__NamedRelationshipClass { public const string Name = "RoleSetOverrides__RoleSet"; }
        public static class RoleSet__AnnotationDefinition__NamedRelationshipClass { public const string Name = "RoleSet__AnnotationDefinition"; }
    }
}
