/*
 * Common base for nodes of the category tree, holding a parent link that Category sets when it
 * adds a child.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public abstract class TemplateTreeItem
    {
        Category m_parent;

        public abstract string Name { get; }

        protected TemplateTreeItem()
        {
            m_parent = null;
        }

        public Category Parent { get { return m_parent; } }

        /// <summary>
        /// Joins names with backslashes up to, but not including, the root. For example, T under C2
        /// under root C1 gives C2\T, and an item with no parent returns just its Name.
        /// </summary>
        public virtual string GetPath()
        {
            string path = Name;
            Category parent = m_parent;
            if (null != parent)
            {
                while (null != parent.m_parent)
                {
                    path = parent.Name + "\\" + path;
                    parent = parent.m_parent;
                    if (null == parent)
                    {
                        break;
                    }
                }
            }
            return path;
        }

        internal void SetParent(Category parent)
        {
            m_parent = parent;
        }
    }
}
