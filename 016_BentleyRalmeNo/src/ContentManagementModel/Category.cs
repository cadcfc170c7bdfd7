using System.Collections;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// A category of the content-management model: a named folder that lists object settings, geometry aspects,
    /// annotation groups and definitions, roles and label definitions, and holds its child categories in a name set of
    /// its own. The lists are bound to the Category___* relationships by ECCategoryBinder.
    /// </summary>
    public class Category : NamedEntityEmbedded
    {
        private IObjectHolder m_childCategoryNameSetHolder = new ObjectHolder();
        private IList m_geometryAspects = new ArrayList();
        private IList m_objectSettings = new ArrayList();
        private IList m_annotationDefinitions = new ArrayList();
        private IList m_annotationGroups = new ArrayList();
        private IList m_roles = new ArrayList();
        private IList m_labelDefinitions = new ArrayList();
        private bool m_isDisplayable = true;

        protected Category()
        {
        }

        internal static Category Create()
        {
            return new Category();
        }

        public IList GeometryAspects { get { return m_geometryAspects; } internal set { m_geometryAspects = value; } }

        public IList ObjectSettings { get { return m_objectSettings; } internal set { m_objectSettings = value; } }

        public IList AnnotationDefinitions { get { return m_annotationDefinitions; } internal set { m_annotationDefinitions = value; } }

        public IList AnnotationGroups { get { return m_annotationGroups; } internal set { m_annotationGroups = value; } }

        public IList Roles { get { return m_roles; } internal set { m_roles = value; } }

        public IList LabelDefinitions { get { return m_labelDefinitions; } internal set { m_labelDefinitions = value; } }

        /// <summary>Gets a value indicating whether the category's objects are displayed.</summary>
        public bool IsDisplayable { get { return m_isDisplayable; } set { m_isDisplayable = value; } }

        internal IObjectHolder ChildCategoryNameSetHolder { get { return m_childCategoryNameSetHolder; } set { m_childCategoryNameSetHolder = value; } }

        /// <summary>The name set of the child categories (made on first use).</summary>
        public CategoryNameSet ChildCategoryNameSet
        {
            get
            {
                CategoryNameSet nameSet = m_childCategoryNameSetHolder.ObjectReference as CategoryNameSet;
                if (nameSet == null)
                {
                    nameSet = CategoryNameSet.Create();
                    nameSet.ParentCategoryHolder.ObjectReference = this;
                    m_childCategoryNameSetHolder.ObjectReference = nameSet;
                }
                return nameSet;
            }
        }
    }
}
