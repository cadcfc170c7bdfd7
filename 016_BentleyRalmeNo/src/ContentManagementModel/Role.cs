/*
 * Defines a named role embedded in its name set, with a description and a parent category reached
 * through an object holder. Instances are made only through the internal Create factory, which
 * RoleNameSet.Add uses.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>A role an annotation definition plays in an annotation group (a named entry with a description).</summary>
    public class Role : NamedEntityEmbedded, ICategorized
    {
        /// <summary>
        /// Starts as an empty holder; ParentCategory gives null if the holder is replaced by null
        /// or holds something other than a Category.
        /// </summary>
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        private string m_description = string.Empty;

        protected Role()
        {
        }

        internal static Role Create()
        {
            return new Role();
        }

        /// <summary>
        /// Null is stored as the empty string, so Description never returns null.
        /// </summary>
        public string Description { get { return m_description; } set { m_description = value ?? string.Empty; } }

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        /// <summary>Copies the source role's description.</summary>
        public void CopyFrom(ContentManagementModel targetModel, Role role)
        {
            // A null source leaves this role's description unchanged.
            if (role != null)
                Description = role.Description;
        }
    }
}
