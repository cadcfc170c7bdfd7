/*
 * Lazily builds and caches the lightweight class for Annotation objects, with the entity class as
 * its base. It then routes one relationship, the forward annotation-to-definition link, to the
 * holder stored on each Annotation.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    public class ECAnnotationBinder 
    {
        /// <summary>
        /// Null until Class is first read, then reused for every later read.
        /// </summary>
        private static ModelLightweightClass m_class;
        private const string CLASS_Annotation = "Annotation";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<Annotation>(
                        CLASS_Annotation,
                        ECClassBinder<Bentley.RalmeNo.Model.EC.ECEntityBinder>.Class,
                        Annotation.Create
                        );

                    // Relationship reads and writes on this class go through the two methods
                    // below.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder res = null;

            // Only this relationship in the forward direction has a holder; any other
            // relationship, or the backward direction, returns null.
            if ((relation.RelationshipClass.Name == "Annotation__AnnotationDefinition") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Forward))
            {
                return ((Annotation)instance).AnnotationDefinitionHolder;
            }

            return res;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Other relationships are ignored, and the cast throws if the instance is not an
            // Annotation.
            if ((relation.RelationshipClass.Name == "Annotation__AnnotationDefinition") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Forward))
            {
                ((Annotation)instance).AnnotationDefinitionHolder = holder;
            }
        }
    }
}
