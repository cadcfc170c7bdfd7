using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The roles an annotation definition plays where an annotation group is used (an AnnotationGroupReference),
    /// overriding the group's own role set for that definition.
    /// </summary>
    public class RoleSetOverrides : RoleSetBase
    {
        private IObjectHolder m_annotationGroupReferenceHolder = new ObjectHolder();
        private IObjectHolder m_rolesHolder = new ObjectHolder();

        protected RoleSetOverrides()
        {
        }

        internal static RoleSetOverrides Create()
        {
            return new RoleSetOverrides();
        }

        internal RoleSetOverrides(AnnotationGroupReference reference, RoleSet roleSet)
        {
            m_annotationGroupReferenceHolder.ObjectReference = reference;
            m_rolesHolder.ObjectReference = roleSet;
            if (roleSet != null)
                foreach (Role role in roleSet.Roles)
                    AddRole(role);
        }

        internal IObjectHolder AnnotationGroupReferenceHolder { get { return m_annotationGroupReferenceHolder; } set { m_annotationGroupReferenceHolder = value; } }

        /// <summary>The holder of the overridden role set (RoleSetOverrides__RoleSet).</summary>
        internal IObjectHolder RolesHolder { get { return m_rolesHolder; } set { m_rolesHolder = value; } }

        public AnnotationGroupReference AnnotationGroupReference { get { return m_annotationGroupReferenceHolder.ObjectReference as AnnotationGroupReference; } }

        /// <summary>The group's role set this overrides.</summary>
        public RoleSet RoleSet { get { return m_rolesHolder.ObjectReference as RoleSet; } }

        /// <summary>The annotation definition whose roles are overridden.</summary>
        public AnnotationDefinition AnnotationDefinition { get { return RoleSet == null ? null : RoleSet.AnnotationDefinition; } }
    }
}
