/*
 * A name-keyed set of annotation definitions: Add makes a new definition and files it under the
 * name in the base set, and Get narrows the base lookup to the definition type.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The annotation definitions of the content-management model, by name.</summary>
    public class AnnotationDefinitionNameSet : NamedEntitySetEmbedding
    {
        protected AnnotationDefinitionNameSet()
        {
        }

        internal static AnnotationDefinitionNameSet Create()
        {
            return new AnnotationDefinitionNameSet();
        }

        public AnnotationDefinition Add(string name)
        {
            return Add(name, AnnotationDefinition.Create()) as AnnotationDefinition;
        }

        /// <summary>
        /// new hides the base Get, so a call through a base-typed reference skips this cast; an
        /// entry of another type reads as null.
        /// </summary>
        public new AnnotationDefinition Get(string name)
        {
            return base.Get(name) as AnnotationDefinition;
        }
    }
}
