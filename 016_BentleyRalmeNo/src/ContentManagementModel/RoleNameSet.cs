/*
 * Keeps roles by name: Add makes a fresh Role through Role.Create and registers it under the name
 * in the base embedding set, and Get narrows lookups to Role.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The roles of the content-management model, by name.</summary>
    public class RoleNameSet : NamedEntitySetEmbedding
    {
        protected RoleNameSet()
        {
        }

        internal static RoleNameSet Create()
        {
            return new RoleNameSet();
        }

        public Role Add(string name)
        {
            // The as cast gives null if the base Add returns anything other than a Role.
            return Add(name, Role.Create()) as Role;
        }

        public new Role Get(string name)
        {
            return base.Get(name) as Role;
        }
    }
}
