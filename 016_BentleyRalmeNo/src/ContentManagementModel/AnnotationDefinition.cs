/*
 * An annotation definition entity with a description and a holder whose object reference is its
 * parent category; CopyFrom takes over another definition's description.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>An annotation definition (what one annotation of a group draws), filed under a category.</summary>
    public class AnnotationDefinition : NamedEntityEmbedded, ICategorized
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        private string m_description = string.Empty;

        protected AnnotationDefinition()
        {
        }

        internal static AnnotationDefinition Create()
        {
            return new AnnotationDefinition();
        }

        /// <summary>
        /// Null is stored as an empty string, so Description never returns null.
        /// </summary>
        public string Description { get { return m_description; } set { m_description = value ?? string.Empty; } }

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        /// <summary>
        /// A null holder or a reference of another type gives null.
        /// </summary>
        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        public void CopyFrom(ContentManagementModel targetModel, AnnotationDefinition annotationDefinition)
        {
            // With a null source nothing changes.
            if (annotationDefinition != null)
                Description = annotationDefinition.Description;
        }
    }
}
