/*
 * An annotation group entity that ties annotation definitions together through role sets, each
 * pairing the group with one definition and holding that definition's roles. The raw list is
 * exposed internally as RoleSetsList, while the public views skip null entries and role sets
 * without a definition. AddAnnotationDefinition looks a definition up before adding, so adding it
 * twice returns the same role set. CopyFrom merges another group's contents into this one by name,
 * matching the source's definitions and roles against the target model.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// An annotation group: the annotation definitions drawn together, each with the roles it plays in the group (one
    /// RoleSet a definition, bound to AnnotationGroup__RoleSet), filed under a category.
    /// </summary>
    public partial class AnnotationGroup : NamedEntityEmbedded, ICategorized
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        /// <summary>
        /// The list is untyped, so the RoleSetsList setter can put in any object; RoleSets casts
        /// every non-null entry and throws InvalidCastException on one that is not a RoleSet.
        /// </summary>
        private IList m_roleSets = new ArrayList();
        private string m_description = string.Empty;

        protected AnnotationGroup()
        {
        }

        internal static AnnotationGroup Create()
        {
            return new AnnotationGroup();
        }

        public string Description { get { return m_description; } set { m_description = value ?? string.Empty; } }

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        internal IList RoleSetsList { get { return m_roleSets; } set { m_roleSets = value; } }

        public IEnumerable<RoleSet> RoleSets { get { return m_roleSets.Cast<RoleSet>().Where(r => r != null); } }

        public IEnumerable<AnnotationDefinition> AnnotationDefinitions
        {
            get
            {
                foreach (RoleSet roleSet in RoleSets)
                    if (roleSet.AnnotationDefinition != null)
                        yield return roleSet.AnnotationDefinition;
            }
        }

        public RoleSet GetRoleSet(AnnotationDefinition annotationDefinition)
        {
            // Matches with == on the definition, so a distinct definition object with the same
            // name is not found; a null argument finds the first role set whose definition is
            // null.
            return RoleSets.FirstOrDefault(r => r.AnnotationDefinition == annotationDefinition);
        }

        /// <summary>Adds a definition to the group (once) and returns its role set.</summary>
        public RoleSet AddAnnotationDefinition(AnnotationDefinition annotationDefinition)
        {
            RoleSet roleSet = GetRoleSet(annotationDefinition);
            // A null definition can still return such a role set found above; otherwise it adds
            // nothing and returns null.
            if (roleSet == null && annotationDefinition != null)
            {
                roleSet = new RoleSet(this, annotationDefinition);
                m_roleSets.Add(roleSet);
            }
            return roleSet;
        }

        public bool RemoveAnnotationDefinition(AnnotationDefinition annotationDefinition)
        {
            RoleSet roleSet = GetRoleSet(annotationDefinition);
            // An unknown definition leaves the list unchanged and gives false.
            if (roleSet == null)
                return false;
            m_roleSets.Remove(roleSet);
            return true;
        }

        /// <summary>
        /// Copies the source group's description and definitions with their roles, taking the target model's
        /// definitions and roles of the same names.
        /// </summary>
        public void CopyFrom(ContentManagementModel targetModel, AnnotationGroup annotationGroup, IObjectTracker targetObjectSpace)
        {
            if (annotationGroup == null)
                return;
            // Adds and never removes: role sets and roles already in this group stay, so repeated
            // copies merge rather than replace.
            Description = annotationGroup.Description;
            foreach (RoleSet source in annotationGroup.RoleSets)
            {
                // The definition is looked up by name in the target model, so a source definition
                // without a same-named one there is skipped with all its roles; targetModel must
                // not be null once a source role set has a definition.
                AnnotationDefinition definition = source.AnnotationDefinition == null ? null : targetModel.GetAnnotationDefinition(source.AnnotationDefinition.Name);
                if (definition == null)
                    continue;
                // Returns the existing role set when the definition is already in the group, so a
                // repeated copy reuses it.
                RoleSet target = AddAnnotationDefinition(definition);
                foreach (Role role in source.Roles)
                {
                    // Roles are matched by name as well; a role the target model lacks is dropped.
                    Role targetRole = targetModel.GetRole(role.Name);
                    if (targetRole != null)
                        target.AddRole(targetRole);
                }
            }
        }
    }
}
