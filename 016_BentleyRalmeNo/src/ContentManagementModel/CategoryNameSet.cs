using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The categories of one level of the content-management model: the model's root sets, or a category's children
    /// (then ParentCategory is that category).
    /// </summary>
    public class CategoryNameSet : NamedEntitySetEmbedding
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();

        protected CategoryNameSet()
        {
        }

        internal static CategoryNameSet Create()
        {
            return new CategoryNameSet();
        }

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        public Category ParentCategory { get { return m_parentCategoryHolder.ObjectReference as Category; } }

        public Category Add(string name)
        {
            return Add(name, Category.Create()) as Category;
        }

        public new Category Get(string name)
        {
            return base.Get(name) as Category;
        }
    }
}
