/*
 * An annotation entity linked to its definition through an object holder; the AnnotationDefinition
 * property reads and writes that holder's object reference, so replacing the holder through
 * AnnotationDefinitionHolder changes what the property returns.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>An annotation drawn for an entity, after its annotation definition (Annotation__AnnotationDefinition).</summary>
    public class Annotation : Entity
    {
        private IObjectHolder m_annotationDefinitionHolder = new ObjectHolder();

        protected Annotation()
        {
        }

        internal static Annotation Create()
        {
            return new Annotation();
        }

        internal IObjectHolder AnnotationDefinitionHolder { get { return m_annotationDefinitionHolder; } set { m_annotationDefinitionHolder = value; } }

        public AnnotationDefinition AnnotationDefinition
        {
            // The as cast makes a reference of another type read as null.
            get { return m_annotationDefinitionHolder.ObjectReference as AnnotationDefinition; }
            set { m_annotationDefinitionHolder.ObjectReference = value; }
        }
    }
}
