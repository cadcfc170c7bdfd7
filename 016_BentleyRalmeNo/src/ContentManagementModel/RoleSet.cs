/*
 * Ties a list of roles, kept by RoleSetBase, to one annotation group and one annotation
 * definition, each kept in an object holder; the public properties read the held objects back,
 * cast to their types.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The roles an annotation definition plays in an annotation group.</summary>
    public class RoleSet : RoleSetBase
    {
        /// <summary>
        /// Both holders start empty so the typed getters work on an instance made by Create before
        /// anything fills them.
        /// </summary>
        private IObjectHolder m_annotationGroupHolder = new ObjectHolder();
        private IObjectHolder m_annotationDefinitionHolder = new ObjectHolder();

        protected RoleSet()
        {
        }

        internal static RoleSet Create()
        {
            return new RoleSet();
        }

        /// <summary>
        /// Binds the group and definition at once, whereas Create leaves both holders empty for
        /// later filling.
        /// </summary>
        internal RoleSet(AnnotationGroup annotationGroup, AnnotationDefinition annotationDefinition)
        {
            m_annotationGroupHolder.ObjectReference = annotationGroup;
            m_annotationDefinitionHolder.ObjectReference = annotationDefinition;
        }

        internal IObjectHolder AnnotationGroupHolder { get { return m_annotationGroupHolder; } set { m_annotationGroupHolder = value; } }

        internal IObjectHolder AnnotationDefinitionHolder { get { return m_annotationDefinitionHolder; } set { m_annotationDefinitionHolder = value; } }

        /// <summary>
        /// Gives null when nothing is held or the held object is of another type; the holder itself
        /// is read without a null check, so it must not be set to null.
        /// </summary>
        public AnnotationGroup AnnotationGroup { get { return m_annotationGroupHolder.ObjectReference as AnnotationGroup; } }

        public AnnotationDefinition AnnotationDefinition { get { return m_annotationDefinitionHolder.ObjectReference as AnnotationDefinition; } }
    }
}
