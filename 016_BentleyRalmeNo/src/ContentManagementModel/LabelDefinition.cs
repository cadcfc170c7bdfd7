/*
 * Defines the label definition entity: a named embedded entity with a never-null description and a
 * replaceable holder for its parent category. New instances come from the internal Create factory.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>A label definition (the text a label shows), filed under a category.</summary>
    public class LabelDefinition : NamedEntityEmbedded, ICategorized
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        /// <summary>
        /// The setter maps null to an empty string, so Description is never null.
        /// </summary>
        private string m_description = string.Empty;

        protected LabelDefinition()
        {
        }

        /// <summary>
        /// The constructor is protected, so code outside the class and its subclasses creates
        /// instances only through this factory.
        /// </summary>
        internal static LabelDefinition Create()
        {
            return new LabelDefinition();
        }

        public string Description { get { return m_description; } set { m_description = value ?? string.Empty; } }

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        /// <summary>
        /// Copies only the description. The name and the category are left as they are, and a null
        /// source changes nothing.
        /// </summary>
        public void CopyFrom(ContentManagementModel targetModel, LabelDefinition labelDefinition)
        {
            if (labelDefinition != null)
                Description = labelDefinition.Description;
        }
    }
}
