/*
 * Ties an annotation group to the roles each of its definitions plays for one owner, under a tag.
 * The group and the owner sit in object holders, and the overrides sit in an untyped list; a
 * binder may swap any of these through the internal properties. Only GetOrCreateRoleOverride adds
 * new overrides. ApplyOverrides and CopyOverridesFrom both go through it, then clear and refill
 * the roles, so roles are replaced rather than merged.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The use of an annotation group by a geometry aspect or application object settings, under a tag: the group,
    /// and for each of its definitions the roles it plays here (RoleSetOverrides, bound to
    /// AnnotationGroupReference__RoleSetOverrides). Holder is the owner's end of GeometryAspect__AnnotationGroupReference.
    /// </summary>
    public class AnnotationGroupReference : Entity
    {
        private IObjectHolder m_annotationGroupHolder = new ObjectHolder();
        private IObjectHolder m_holder = new ObjectHolder();
        /// <summary>
        /// Holds RoleSetOverrides entries. The typed view casts each element, so any other type
        /// placed here through RolesList makes enumeration throw, while null entries are skipped.
        /// </summary>
        private IList m_roles = new ArrayList();
        private string m_tag = string.Empty;

        protected AnnotationGroupReference()
        {
        }

        internal static AnnotationGroupReference Create()
        {
            return new AnnotationGroupReference();
        }

        public AnnotationGroupReference(string tag, AnnotationGroup annotationGroup)
        {
            m_tag = tag;
            m_annotationGroupHolder.ObjectReference = annotationGroup;
        }

        public string Tag { get { return m_tag; } set { m_tag = value; } }

        internal IObjectHolder AnnotationGroupHolder { get { return m_annotationGroupHolder; } set { m_annotationGroupHolder = value; } }

        internal IObjectHolder Holder { get { return m_holder; } set { m_holder = value; } }

        internal IList RolesList { get { return m_roles; } set { m_roles = value; } }

        /// <summary>
        /// Null when the holder's object isn't an AnnotationGroup, because of the as cast.
        /// </summary>
        public AnnotationGroup AnnotationGroup { get { return m_annotationGroupHolder.ObjectReference as AnnotationGroup; } }

        public IEnumerable<RoleSetOverrides> RoleSetOverrides { get { return m_roles.Cast<RoleSetOverrides>().Where(r => r != null); } }

        public bool TryGetRoleOverride(AnnotationDefinition annotationDefinition, out RoleSetOverrides roleOverride)
        {
            // Takes the first override whose definition is == to the argument; with none, the out
            // value is null and the result false.
            roleOverride = RoleSetOverrides.FirstOrDefault(r => r.AnnotationDefinition == annotationDefinition);
            return roleOverride != null;
        }

        /// <summary>The roles the definition plays here: the existing override, or a new one holding the group's roles for it.</summary>
        public RoleSetOverrides GetOrCreateRoleOverride(AnnotationDefinition annotationDefinition)
        {
            RoleSetOverrides roleOverride;
            if (TryGetRoleOverride(annotationDefinition, out roleOverride))
                return roleOverride;
            AnnotationGroup group = AnnotationGroup;
            RoleSet roleSet = group == null ? null : group.GetRoleSet(annotationDefinition);
            // A definition the group lacks is added to the group, so creating an override can
            // change the group itself; with no group, the override is made with a null role set.
            if (roleSet == null && group != null)
                roleSet = group.AddAnnotationDefinition(annotationDefinition);
            roleOverride = new RoleSetOverrides(this, roleSet);
            // Stored so the next lookup for this definition finds it instead of making a second
            // override.
            m_roles.Add(roleOverride);
            return roleOverride;
        }

        /// <summary>Sets the roles of the named definitions (the group's definitions and the model's roles of those names).</summary>
        internal void ApplyOverrides(IEnumerable<OverrideData> dataEnumerable)
        {
            AnnotationGroup group = AnnotationGroup;
            if (group == null)
                return;
            // Every group definition gets an override first, even if no data names it.
            foreach (AnnotationDefinition definition in group.AnnotationDefinitions)
                GetOrCreateRoleOverride(definition);
            if (dataEnumerable == null)
                return;
            foreach (OverrideData data in dataEnumerable)
            {
                // Data is matched to definitions by name; the first match wins and unknown names
                // are skipped.
                AnnotationDefinition definition = group.AnnotationDefinitions.FirstOrDefault(d => d.Name == data.AnnotationDefinitionName);
                if (definition == null)
                    continue;
                RoleSetOverrides roleOverride = GetOrCreateRoleOverride(definition);
                RoleSet roleSet = roleOverride.RoleSet;
                // Clearing first makes the data replace the roles; data with no role names leaves
                // the override empty.
                roleOverride.ClearRoles();
                foreach (string roleName in data.RoleNames)
                {
                    // Names are looked up in the override's own role set: names A and C against a
                    // set holding A and B leave only A, and with no role set nothing is added.
                    Role role = roleSet == null ? null : roleSet.Roles.FirstOrDefault(r => r.Name == roleName);
                    if (role != null)
                        roleOverride.AddRole(role);
                }
            }
        }

        /// <summary>Copies the source reference's role overrides onto this one (the target model's roles of the same names).</summary>
        internal void CopyOverridesFrom(ContentManagementModel targetModel, AnnotationGroupReference source)
        {
            foreach (RoleSetOverrides sourceOverride in source.RoleSetOverrides)
            {
                // Definitions are found by name in the target model; a source override without a
                // definition, or whose name the target lacks, is skipped.
                AnnotationDefinition definition = sourceOverride.AnnotationDefinition == null ? null : targetModel.GetAnnotationDefinition(sourceOverride.AnnotationDefinition.Name);
                if (definition == null)
                    continue;
                RoleSetOverrides targetOverride = GetOrCreateRoleOverride(definition);
                targetOverride.ClearRoles();
                foreach (Role role in sourceOverride.Roles)
                {
                    // Roles come from the target model by name, not from a role set: source roles
                    // A and B with only A in the target model leave the target override holding
                    // just A.
                    Role targetRole = targetModel.GetRole(role.Name);
                    if (targetRole != null)
                        targetOverride.AddRole(targetRole);
                }
            }
        }
    }
}
