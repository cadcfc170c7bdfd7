using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>A list of roles (bound to the RoleSetBase__Role relationship): the roles of a definition in a group, or their overrides.</summary>
    public abstract class RoleSetBase : Entity
    {
        private IList m_roles = new ArrayList();

        protected RoleSetBase()
        {
        }

        internal IList RolesListForDelegates { get { return m_roles; } set { m_roles = value; } }

        public IEnumerable<Role> Roles { get { return m_roles.Cast<Role>().Where(r => r != null); } }

        public void AddRole(Role role)
        {
            if (role != null && !m_roles.Contains(role))
                m_roles.Add(role);
        }

        public bool RemoveRole(Role role)
        {
            if (!m_roles.Contains(role))
                return false;
            m_roles.Remove(role);
            return true;
        }

        public void ClearRoles()
        {
            m_roles.Clear();
        }
    }
}
