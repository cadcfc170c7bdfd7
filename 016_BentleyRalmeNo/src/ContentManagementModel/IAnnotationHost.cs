/*
 * Declares how annotation groups are stored and found by a string tag through get, remove and add,
 * with one add overload that also takes override data. The Try methods return a bool and pass the
 * target type or role override back through an out parameter.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    public interface IAnnotationHost
    {
        AnnotationGroup GetAnnotationGroup(string tag);

        bool RemoveAnnotationGroup(string tag);

        void AddAnnotationGroup(string tag, AnnotationGroup annotationGroup);

        void AddAnnotationGroup(string tag, AnnotationGroup annotationGroup,IEnumerable<OverrideData> dataEnumerable);

        bool TryGetAnnotationTargetType(string tag, out SchemaNameClassNamePair targetType);

        IEnumerable<RoleSetOverrides> GetRoleSetOverrides(string tag);

        bool TryGetRoleOverride(AnnotationGroup grp, AnnotationDefinition annotationDefinition, out RoleSetOverrides roleOverride);
    }
}
